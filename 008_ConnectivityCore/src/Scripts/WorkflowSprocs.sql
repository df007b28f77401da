-- Workflow procedures of a vault: the same as the system database's (WorkflowMasterSprocs.sql), over the
-- vault's case tables and its views of the system database's definitions (WorkflowSchema.sql).
DELIMITER $$

CREATE OR REPLACE PROCEDURE CreateWorkflow(IN p_Name VARCHAR(255))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO Workflow (Name) VALUES (p_Name);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE CreateWorkflowState(IN p_WorkflowId BIGINT, IN p_IsInitial INT, IN p_Name VARCHAR(255))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO WorkflowState (WorkflowId, Name, IsInitial) VALUES (p_WorkflowId, p_Name, p_IsInitial <> 0);
  SET v_id = LAST_INSERT_ID();
  IF p_IsInitial <> 0 THEN
    UPDATE Workflow SET InitialStateId = v_id WHERE WorkflowId = p_WorkflowId;
  END IF;
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE CreateWorkflowActivity(IN p_WorkflowId BIGINT, IN p_Name VARCHAR(255), IN p_NextStateId BIGINT)
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO WorkflowActivity (WorkflowId, Name, NextStateId) VALUES (p_WorkflowId, p_Name, p_NextStateId);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE CreateWorkflowRole(IN p_WorkflowId BIGINT, IN p_Name VARCHAR(255), IN p_IsCaseRole INT)
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO WorkflowRole (WorkflowId, Name, IsCaseRole) VALUES (p_WorkflowId, p_Name, p_IsCaseRole <> 0);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE AddWorkflowStateActivity(IN p_StateId BIGINT, IN p_ActivityId BIGINT)
BEGIN
  INSERT IGNORE INTO WorkflowStateActivity (StateId, ActivityId) VALUES (p_StateId, p_ActivityId);
END$$

CREATE OR REPLACE PROCEDURE AddWorkflowActivityRole(IN p_ActivityId BIGINT, IN p_RoleId BIGINT)
BEGIN
  INSERT IGNORE INTO WorkflowActivityRole (ActivityId, RoleId) VALUES (p_ActivityId, p_RoleId);
END$$

CREATE OR REPLACE PROCEDURE GetWorkflow(IN p_Name VARCHAR(255))
BEGIN
  SELECT WorkflowId, Name, InitialStateId, DefaultRoutingId, Active FROM Workflow WHERE Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowById(IN p_WorkflowId BIGINT)
BEGIN
  SELECT WorkflowId, Name, InitialStateId, DefaultRoutingId, Active FROM Workflow WHERE WorkflowId = p_WorkflowId;
END$$

CREATE OR REPLACE PROCEDURE GetAllActiveWorkflows()
BEGIN
  SELECT WorkflowId, Name, InitialStateId, DefaultRoutingId, Active FROM Workflow WHERE Active = 1 ORDER BY Name;
END$$

CREATE OR REPLACE PROCEDURE SetWorkflowDefaultRouting(IN p_WorkflowId BIGINT, IN p_RoutingId BIGINT)
BEGIN
  UPDATE Workflow SET DefaultRoutingId = p_RoutingId WHERE WorkflowId = p_WorkflowId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowState(IN p_WorkflowId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  SELECT StateId, WorkflowId, Name FROM WorkflowState WHERE WorkflowId = p_WorkflowId AND Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowStateById(IN p_WorkflowId BIGINT, IN p_StateId BIGINT)
BEGIN
  SELECT StateId, WorkflowId, Name FROM WorkflowState WHERE WorkflowId = p_WorkflowId AND StateId = p_StateId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowStatesByWorkflowId(IN p_WorkflowId BIGINT)
BEGIN
  SELECT StateId, WorkflowId, Name FROM WorkflowState WHERE WorkflowId = p_WorkflowId ORDER BY StateId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRole(IN p_WorkflowId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  SELECT RoleId, WorkflowId, Name FROM WorkflowRole WHERE WorkflowId = p_WorkflowId AND Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRoleById(IN p_RoleId BIGINT)
BEGIN
  SELECT RoleId, WorkflowId, Name FROM WorkflowRole WHERE RoleId = p_RoleId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRolesByWorkflowId(IN p_WorkflowId BIGINT)
BEGIN
  SELECT RoleId, WorkflowId, Name FROM WorkflowRole WHERE WorkflowId = p_WorkflowId ORDER BY RoleId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowActivityById(IN p_WorkflowId BIGINT, IN p_ActivityId BIGINT)
BEGIN
  SELECT ActivityId, WorkflowId, Name, NextStateId FROM WorkflowActivity WHERE WorkflowId = p_WorkflowId AND ActivityId = p_ActivityId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowActivityByName(IN p_WorkflowId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  SELECT ActivityId, WorkflowId, Name, NextStateId FROM WorkflowActivity WHERE WorkflowId = p_WorkflowId AND Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowActivitiesByWorkflowId(IN p_WorkflowId BIGINT)
BEGIN
  SELECT ActivityId, WorkflowId, Name, NextStateId FROM WorkflowActivity WHERE WorkflowId = p_WorkflowId ORDER BY ActivityId;
END$$

CREATE OR REPLACE PROCEDURE CreateWorkflowRouting(IN p_WorkflowId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO WorkflowRouting (WorkflowId, Name) VALUES (p_WorkflowId, p_Name);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE CopyWorkflowRouting(IN p_RoutingId BIGINT, IN p_WorkflowId BIGINT, IN p_SameName INT, IN p_MakeDefault TINYINT(1))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO WorkflowRouting (WorkflowId, Name, Active, Dirty)
    SELECT p_WorkflowId, IF(p_SameName <> 0, Name, CONCAT(Name, ' (', RoutingId, ')')), Active, 0
      FROM WorkflowRouting WHERE RoutingId = p_RoutingId;
  SET v_id = LAST_INSERT_ID();
  INSERT INTO WorkflowRoutingActivity (RoutingId, ActivityId, RequiresAllRespond)
    SELECT v_id, ActivityId, RequiresAllRespond FROM WorkflowRoutingActivity WHERE RoutingId = p_RoutingId;
  INSERT INTO WorkflowRoutingMember (RoutingId, UserId)
    SELECT v_id, UserId FROM WorkflowRoutingMember WHERE RoutingId = p_RoutingId;
  INSERT INTO WorkflowRoutingMemberRole (RoutingMemberId, RoleId)
    SELECT n.RoutingMemberId, r.RoleId FROM WorkflowRoutingMember o
      JOIN WorkflowRoutingMemberRole r ON r.RoutingMemberId = o.RoutingMemberId
      JOIN WorkflowRoutingMember n ON n.RoutingId = v_id AND n.UserId = o.UserId
     WHERE o.RoutingId = p_RoutingId;
  UPDATE WorkflowRouting SET Dirty = 1 WHERE RoutingId = p_RoutingId;
  IF p_MakeDefault = 1 THEN
    UPDATE Workflow SET DefaultRoutingId = v_id WHERE WorkflowId = p_WorkflowId;
  END IF;
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE DeleteWorkflowRouting(IN p_WorkflowId BIGINT, IN p_RoutingId BIGINT)
BEGIN
  DECLARE v_ret INT;
  IF EXISTS (SELECT 1 FROM Workflow WHERE WorkflowId = p_WorkflowId AND DefaultRoutingId = p_RoutingId)
     OR EXISTS (SELECT 1 FROM WorkflowCase WHERE RoutingId = p_RoutingId) THEN
    SET v_ret = 1;
  ELSE
    DELETE r FROM WorkflowRoutingMemberRole r JOIN WorkflowRoutingMember m ON m.RoutingMemberId = r.RoutingMemberId
     WHERE m.RoutingId = p_RoutingId;
    DELETE FROM WorkflowRoutingMember WHERE RoutingId = p_RoutingId;
    DELETE FROM WorkflowRoutingActivity WHERE RoutingId = p_RoutingId;
    DELETE FROM WorkflowRouting WHERE RoutingId = p_RoutingId AND WorkflowId = p_WorkflowId;
    SET v_ret = 0;
  END IF;
  SELECT v_ret;
END$$

CREATE OR REPLACE PROCEDURE kv_MissingRoutingRoles(IN p_WorkflowId BIGINT, IN p_RoutingId BIGINT)
BEGIN
  SELECT DISTINCT r.RoleId, r.Name FROM WorkflowRole r
    JOIN WorkflowActivityRole ar ON ar.RoleId = r.RoleId
   WHERE r.WorkflowId = p_WorkflowId AND r.IsCaseRole = 0
     AND NOT EXISTS (SELECT 1 FROM WorkflowRoutingMember m JOIN WorkflowRoutingMemberRole mr ON mr.RoutingMemberId = m.RoutingMemberId
                      WHERE m.RoutingId = p_RoutingId AND mr.RoleId = r.RoleId)
   ORDER BY r.RoleId;
END$$

CREATE OR REPLACE PROCEDURE GetMissingWorkflowRoutingMemberRoles(IN p_WorkflowId BIGINT, IN p_RoutingId BIGINT)
BEGIN
  CALL kv_MissingRoutingRoles(p_WorkflowId, p_RoutingId);
END$$

CREATE OR REPLACE PROCEDURE SetWorkflowRoutingActive(IN p_WorkflowId BIGINT, IN p_RoutingId BIGINT, IN p_Active TINYINT(1))
BEGIN
  DECLARE v_ret INT;
  IF p_Active = 1 AND EXISTS (SELECT 1 FROM WorkflowRole r JOIN WorkflowActivityRole ar ON ar.RoleId = r.RoleId
                               WHERE r.WorkflowId = p_WorkflowId AND r.IsCaseRole = 0
                                 AND NOT EXISTS (SELECT 1 FROM WorkflowRoutingMember m
                                                   JOIN WorkflowRoutingMemberRole mr ON mr.RoutingMemberId = m.RoutingMemberId
                                                  WHERE m.RoutingId = p_RoutingId AND mr.RoleId = r.RoleId)) THEN
    SET v_ret = 1;
  ELSEIF p_Active = 0 AND EXISTS (SELECT 1 FROM Workflow WHERE WorkflowId = p_WorkflowId AND DefaultRoutingId = p_RoutingId) THEN
    SET v_ret = 1;
  ELSE
    UPDATE WorkflowRouting SET Active = p_Active WHERE RoutingId = p_RoutingId AND WorkflowId = p_WorkflowId;
    SET v_ret = 0;
  END IF;
  SELECT v_ret;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRouting(IN p_WorkflowId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  SELECT RoutingId, Name, WorkflowId, Active, Dirty FROM WorkflowRouting WHERE WorkflowId = p_WorkflowId AND Name = p_Name
   ORDER BY RoutingId DESC LIMIT 1;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRoutingById(IN p_RoutingId BIGINT)
BEGIN
  SELECT r.RoutingId, r.Name, r.WorkflowId, r.Active, r.Dirty, (w.DefaultRoutingId <=> r.RoutingId) AS IsDefault
    FROM WorkflowRouting r JOIN Workflow w ON w.WorkflowId = r.WorkflowId WHERE r.RoutingId = p_RoutingId;
END$$

CREATE OR REPLACE PROCEDURE GetAllWorkflowRoutings(IN p_WorkflowId BIGINT)
BEGIN
  SELECT RoutingId, Name, WorkflowId, Active, Dirty FROM WorkflowRouting WHERE WorkflowId = p_WorkflowId ORDER BY RoutingId;
END$$

CREATE OR REPLACE PROCEDURE CreateWorkflowRoutingActivity(IN p_RoutingId BIGINT, IN p_ActivityId BIGINT, IN p_RequiresAllRespond INT)
BEGIN
  INSERT INTO WorkflowRoutingActivity (RoutingId, ActivityId, RequiresAllRespond) VALUES (p_RoutingId, p_ActivityId, p_RequiresAllRespond <> 0)
    ON DUPLICATE KEY UPDATE RequiresAllRespond = p_RequiresAllRespond <> 0;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRoutingActivity(IN p_RoutingId BIGINT, IN p_ActivityId BIGINT)
BEGIN
  SELECT ra.RoutingActivityId, a.ActivityId, IFNULL(ra.RequiresAllRespond, 0) AS RequiresAllRespond
    FROM WorkflowActivity a LEFT JOIN WorkflowRoutingActivity ra ON ra.ActivityId = a.ActivityId AND ra.RoutingId = p_RoutingId
   WHERE a.ActivityId = p_ActivityId;
END$$

CREATE OR REPLACE PROCEDURE CreateWorkflowRoutingMember(IN p_UserId BIGINT, IN p_RoutingId BIGINT)
BEGIN
  INSERT IGNORE INTO WorkflowRoutingMember (RoutingId, UserId) VALUES (p_RoutingId, p_UserId);
  CALL GetWorkflowRoutingMember(p_RoutingId, p_UserId);
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRoutingMember(IN p_RoutingId BIGINT, IN p_UserId BIGINT)
BEGIN
  SELECT m.RoutingMemberId, m.UserId, IFNULL(u.Email, '') AS Email
    FROM WorkflowRoutingMember m LEFT JOIN UserGroup u ON u.UserGroupId = m.UserId
   WHERE m.RoutingId = p_RoutingId AND m.UserId = p_UserId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRoutingMembers(IN p_RoutingId BIGINT)
BEGIN
  SELECT m.RoutingMemberId, m.UserId, IFNULL(u.Email, '') AS Email
    FROM WorkflowRoutingMember m LEFT JOIN UserGroup u ON u.UserGroupId = m.UserId
   WHERE m.RoutingId = p_RoutingId ORDER BY m.RoutingMemberId;
END$$

CREATE OR REPLACE PROCEDURE DeleteWorkflowRoutingMember(IN p_WorkflowId BIGINT, IN p_RoutingId BIGINT, IN p_RoutingMemberId BIGINT)
BEGIN
  DECLARE v_ret INT;
  DELETE FROM WorkflowRoutingMemberRole WHERE RoutingMemberId = p_RoutingMemberId;
  DELETE FROM WorkflowRoutingMember WHERE RoutingMemberId = p_RoutingMemberId AND RoutingId = p_RoutingId;
  UPDATE WorkflowRouting SET Dirty = 1 WHERE RoutingId = p_RoutingId;
  SET v_ret = 0;
  SELECT v_ret;
END$$

CREATE OR REPLACE PROCEDURE AddWorkflowRoutingMemberRole(IN p_RoutingMemberId BIGINT, IN p_RoleId BIGINT)
BEGIN
  INSERT IGNORE INTO WorkflowRoutingMemberRole (RoutingMemberId, RoleId) VALUES (p_RoutingMemberId, p_RoleId);
END$$

CREATE OR REPLACE PROCEDURE DeleteWorkflowRoutingMemberRole(IN p_WorkflowId BIGINT, IN p_RoutingId BIGINT, IN p_RoutingMemberId BIGINT, IN p_RoleId BIGINT)
BEGIN
  DECLARE v_ret INT;
  DELETE FROM WorkflowRoutingMemberRole WHERE RoutingMemberId = p_RoutingMemberId AND RoleId = p_RoleId;
  UPDATE WorkflowRouting SET Dirty = 1 WHERE RoutingId = p_RoutingId;
  SET v_ret = 0;
  SELECT v_ret;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRoutingMemberRole(IN p_RoutingMemberId BIGINT, IN p_RoleId BIGINT)
BEGIN
  SELECT r.RoleId, r.Name, r.WorkflowId FROM WorkflowRoutingMemberRole mr JOIN WorkflowRole r ON r.RoleId = mr.RoleId
   WHERE mr.RoutingMemberId = p_RoutingMemberId AND mr.RoleId = p_RoleId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowRoutingMemberRoles(IN p_RoutingMemberId BIGINT)
BEGIN
  SELECT r.RoleId, r.Name, r.WorkflowId FROM WorkflowRoutingMemberRole mr JOIN WorkflowRole r ON r.RoleId = mr.RoleId
   WHERE mr.RoutingMemberId = p_RoutingMemberId ORDER BY r.RoleId;
END$$

CREATE OR REPLACE PROCEDURE CreateWorkflowCase(IN p_WorkflowId BIGINT, IN p_RoutingId BIGINT, IN p_ObjectId BIGINT)
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO WorkflowCase (WorkflowId, RoutingId, ObjectId, CurrentStateId) VALUES (p_WorkflowId, p_RoutingId, p_ObjectId, 0);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCase(IN p_CaseId BIGINT)
BEGIN
  SELECT CaseId, WorkflowId, CurrentStateId, ObjectId FROM WorkflowCase WHERE CaseId = p_CaseId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseByEntityId(IN p_EntityId BIGINT)
BEGIN
  SELECT CaseId, WorkflowId, ObjectId, CurrentStateId FROM WorkflowCase WHERE ObjectId = p_EntityId ORDER BY CaseId DESC LIMIT 1;
END$$

CREATE OR REPLACE PROCEDURE ActivateWorkflowCase(IN p_CaseId BIGINT)
BEGIN
  DECLARE v_routing BIGINT;
  DECLARE v_caserouting BIGINT;
  SET v_routing = (SELECT RoutingId FROM WorkflowCase WHERE CaseId = p_CaseId);
  IF v_routing IS NOT NULL AND NOT EXISTS (SELECT 1 FROM WorkflowCaseRouting WHERE CaseId = p_CaseId) THEN
    INSERT INTO WorkflowCaseRouting (CaseId, RoutingId) VALUES (p_CaseId, v_routing);
    SET v_caserouting = LAST_INSERT_ID();
    INSERT INTO WorkflowCaseRoutingActivity (CaseRoutingId, ActivityId, RequiresAllRespond)
      SELECT v_caserouting, ActivityId, RequiresAllRespond FROM WorkflowRoutingActivity WHERE RoutingId = v_routing;
    INSERT INTO WorkflowCaseRoutingMember (CaseRoutingId, UserId, RoutingMemberId)
      SELECT v_caserouting, UserId, RoutingMemberId FROM WorkflowRoutingMember WHERE RoutingId = v_routing;
    INSERT INTO WorkflowCaseRoutingMemberRole (CaseRoutingMemberId, RoleId)
      SELECT cm.CaseRoutingMemberId, mr.RoleId FROM WorkflowCaseRoutingMember cm
        JOIN WorkflowRoutingMemberRole mr ON mr.RoutingMemberId = cm.RoutingMemberId
       WHERE cm.CaseRoutingId = v_caserouting;
  END IF;
  UPDATE WorkflowCase c JOIN Workflow w ON w.WorkflowId = c.WorkflowId
     SET c.CurrentStateId = IFNULL(w.InitialStateId, 0) WHERE c.CaseId = p_CaseId;
  CALL GetWorkflowCase(p_CaseId);
END$$

CREATE OR REPLACE PROCEDURE ExecuteWorkflowCaseActivity(IN p_CaseId BIGINT, IN p_CaseRoutingMemberId BIGINT, IN p_ActivityId BIGINT)
BEGIN
  DECLARE v_next BIGINT;
  INSERT INTO WorkflowCaseActivityHistory (CaseId, StateId, ActivityId, CaseRoutingMemberId, ActivityDate)
    SELECT CaseId, CurrentStateId, p_ActivityId, p_CaseRoutingMemberId, UTC_TIMESTAMP() FROM WorkflowCase WHERE CaseId = p_CaseId;
  SET v_next = (SELECT NextStateId FROM WorkflowActivity WHERE ActivityId = p_ActivityId);
  IF v_next IS NOT NULL THEN
    UPDATE WorkflowCase SET CurrentStateId = v_next WHERE CaseId = p_CaseId;
  END IF;
  CALL GetWorkflowCase(p_CaseId);
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseActivity(IN p_CaseId BIGINT, IN p_ActivityName VARCHAR(255))
BEGIN
  SELECT a.ActivityId, a.WorkflowId, IFNULL(s.Name, ''), a.NextStateId
    FROM WorkflowCase c JOIN WorkflowActivity a ON a.WorkflowId = c.WorkflowId AND a.Name = p_ActivityName
    LEFT JOIN WorkflowState s ON s.StateId = c.CurrentStateId
   WHERE c.CaseId = p_CaseId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseRoutingMemberActivities(IN p_CaseId BIGINT, IN p_CaseRoutingMemberId BIGINT)
BEGIN
  SELECT DISTINCT a.ActivityId, a.WorkflowId, a.Name, a.NextStateId
    FROM WorkflowCase c
    JOIN WorkflowStateActivity sa ON sa.StateId = c.CurrentStateId
    JOIN WorkflowActivity a ON a.ActivityId = sa.ActivityId
    JOIN WorkflowActivityRole ar ON ar.ActivityId = a.ActivityId
    JOIN WorkflowCaseRoutingMemberRole mr ON mr.RoleId = ar.RoleId AND mr.CaseRoutingMemberId = p_CaseRoutingMemberId
   WHERE c.CaseId = p_CaseId
   ORDER BY a.ActivityId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseActiveMembers(IN p_CaseId BIGINT)
BEGIN
  SELECT DISTINCT cm.CaseRoutingMemberId, cm.RoutingMemberId, cm.UserId, IFNULL(u.Name, '')
    FROM WorkflowCase c
    JOIN WorkflowCaseRouting cr ON cr.CaseId = c.CaseId
    JOIN WorkflowCaseRoutingMember cm ON cm.CaseRoutingId = cr.CaseRoutingId
    JOIN WorkflowCaseRoutingMemberRole mr ON mr.CaseRoutingMemberId = cm.CaseRoutingMemberId
    JOIN WorkflowActivityRole ar ON ar.RoleId = mr.RoleId
    JOIN WorkflowStateActivity sa ON sa.ActivityId = ar.ActivityId AND sa.StateId = c.CurrentStateId
    LEFT JOIN UserGroup u ON u.UserGroupId = cm.UserId
   WHERE c.CaseId = p_CaseId;
END$$

CREATE OR REPLACE PROCEDURE GetUserWorkflowCaseWorklist(IN p_UserId BIGINT)
BEGIN
  SELECT DISTINCT cm.CaseRoutingMemberId, cm.RoutingMemberId, c.CaseId, c.ObjectId
    FROM WorkflowCaseRoutingMember cm
    JOIN WorkflowCaseRouting cr ON cr.CaseRoutingId = cm.CaseRoutingId
    JOIN WorkflowCase c ON c.CaseId = cr.CaseId
    JOIN WorkflowCaseRoutingMemberRole mr ON mr.CaseRoutingMemberId = cm.CaseRoutingMemberId
    JOIN WorkflowActivityRole ar ON ar.RoleId = mr.RoleId
    JOIN WorkflowStateActivity sa ON sa.ActivityId = ar.ActivityId AND sa.StateId = c.CurrentStateId
   WHERE cm.UserId = p_UserId;
END$$

CREATE OR REPLACE PROCEDURE kv_CaseHistory(IN p_CaseId BIGINT, IN p_StateId BIGINT, IN p_ToStateId BIGINT)
BEGIN
  SELECT h.CaseId, h.HistoryId, IFNULL(s.Name, ''), h.StateId, IFNULL(a.Name, ''), h.ActivityId, u.Name,
         h.ActivityDate, h.CaseRoutingMemberId, IFNULL(cm.UserId, 0), IFNULL(u.Name, '')
    FROM WorkflowCaseActivityHistory h
    LEFT JOIN WorkflowState s ON s.StateId = h.StateId
    LEFT JOIN WorkflowActivity a ON a.ActivityId = h.ActivityId
    LEFT JOIN WorkflowCaseRoutingMember cm ON cm.CaseRoutingMemberId = h.CaseRoutingMemberId
    LEFT JOIN UserGroup u ON u.UserGroupId = cm.UserId
   WHERE h.CaseId = p_CaseId
     AND (p_StateId IS NULL OR h.StateId = p_StateId)
     AND (p_ToStateId IS NULL OR a.NextStateId = p_ToStateId)
   ORDER BY h.HistoryId DESC;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseActivityHistory(IN p_CaseId BIGINT)
BEGIN
  CALL kv_CaseHistory(p_CaseId, NULL, NULL);
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseStateActivityHistory(IN p_CaseId BIGINT, IN p_StateId BIGINT)
BEGIN
  CALL kv_CaseHistory(p_CaseId, p_StateId, NULL);
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseCurrentStateActivityHistory(IN p_CaseId BIGINT)
BEGIN
  DECLARE v_state BIGINT;
  SET v_state = (SELECT CurrentStateId FROM WorkflowCase WHERE CaseId = p_CaseId);
  CALL kv_CaseHistory(p_CaseId, IFNULL(v_state, -1), NULL);
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseActivityTransitionHistory(IN p_CaseId BIGINT, IN p_StateId BIGINT, IN p_MostRecentOnly INT)
BEGIN
  IF p_MostRecentOnly <> 0 THEN
    SELECT h.CaseId, h.HistoryId, IFNULL(s.Name, ''), h.StateId, IFNULL(a.Name, ''), h.ActivityId, u.Name,
           h.ActivityDate, h.CaseRoutingMemberId, IFNULL(cm.UserId, 0), IFNULL(u.Name, '')
      FROM WorkflowCaseActivityHistory h
      LEFT JOIN WorkflowState s ON s.StateId = h.StateId
      JOIN WorkflowActivity a ON a.ActivityId = h.ActivityId
      LEFT JOIN WorkflowCaseRoutingMember cm ON cm.CaseRoutingMemberId = h.CaseRoutingMemberId
      LEFT JOIN UserGroup u ON u.UserGroupId = cm.UserId
     WHERE h.CaseId = p_CaseId AND a.NextStateId = p_StateId
     ORDER BY h.HistoryId DESC LIMIT 1;
  ELSE
    CALL kv_CaseHistory(p_CaseId, NULL, p_StateId);
  END IF;
END$$

CREATE OR REPLACE PROCEDURE kv_CaseMembers(IN p_CaseId BIGINT, IN p_UserId BIGINT, IN p_MemberId BIGINT)
BEGIN
  SELECT cm.CaseRoutingMemberId, cm.UserId, cm.CaseRoutingId, IFNULL(u.Name, '')
    FROM WorkflowCaseRoutingMember cm
    JOIN WorkflowCaseRouting cr ON cr.CaseRoutingId = cm.CaseRoutingId
    LEFT JOIN UserGroup u ON u.UserGroupId = cm.UserId
   WHERE (p_CaseId IS NULL OR cr.CaseId = p_CaseId)
     AND (p_UserId IS NULL OR cm.UserId = p_UserId)
     AND (p_MemberId IS NULL OR cm.CaseRoutingMemberId = p_MemberId)
   ORDER BY cm.CaseRoutingMemberId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseRouting(IN p_CaseId BIGINT)
BEGIN
  SELECT CaseRoutingId, CaseId, RoutingId FROM WorkflowCaseRouting WHERE CaseId = p_CaseId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseRoutingMember(IN p_CaseRoutingMemberId BIGINT)
BEGIN
  CALL kv_CaseMembers(NULL, NULL, p_CaseRoutingMemberId);
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseRoutingMemberByUserId(IN p_CaseId BIGINT, IN p_UserId BIGINT)
BEGIN
  CALL kv_CaseMembers(p_CaseId, p_UserId, NULL);
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseRoutingMembers(IN p_CaseId BIGINT)
BEGIN
  CALL kv_CaseMembers(p_CaseId, NULL, NULL);
END$$

CREATE OR REPLACE PROCEDURE AddWorkflowCaseRoutingMember(IN p_CaseId BIGINT, IN p_UserId BIGINT)
BEGIN
  INSERT IGNORE INTO WorkflowCaseRoutingMember (CaseRoutingId, UserId, RoutingMemberId)
    SELECT CaseRoutingId, p_UserId, 0 FROM WorkflowCaseRouting WHERE CaseId = p_CaseId;
  CALL kv_CaseMembers(p_CaseId, p_UserId, NULL);
END$$

CREATE OR REPLACE PROCEDURE AddWorkflowCaseRoutingMemberRoleId(IN p_CaseId BIGINT, IN p_UserId BIGINT, IN p_RoleId BIGINT)
BEGIN
  INSERT IGNORE INTO WorkflowCaseRoutingMemberRole (CaseRoutingMemberId, RoleId)
    SELECT cm.CaseRoutingMemberId, p_RoleId FROM WorkflowCaseRoutingMember cm
      JOIN WorkflowCaseRouting cr ON cr.CaseRoutingId = cm.CaseRoutingId
     WHERE cr.CaseId = p_CaseId AND cm.UserId = p_UserId;
  SELECT ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE AddWorkflowCaseRoutingMemberRole(IN p_CaseId BIGINT, IN p_UserId BIGINT, IN p_RoleName VARCHAR(255))
BEGIN
  DECLARE v_role BIGINT;
  SET v_role = (SELECT MIN(r.RoleId) FROM WorkflowCase c JOIN WorkflowRole r ON r.WorkflowId = c.WorkflowId AND r.Name = p_RoleName
                 WHERE c.CaseId = p_CaseId);
  CALL AddWorkflowCaseRoutingMemberRoleId(p_CaseId, p_UserId, v_role);
END$$

CREATE OR REPLACE PROCEDURE RemoveWorkflowCaseRoutingMemberRole(IN p_CaseId BIGINT, IN p_UserId BIGINT, IN p_RoleId BIGINT)
BEGIN
  DECLARE v_ret INT;
  DELETE mr FROM WorkflowCaseRoutingMemberRole mr
    JOIN WorkflowCaseRoutingMember cm ON cm.CaseRoutingMemberId = mr.CaseRoutingMemberId
    JOIN WorkflowCaseRouting cr ON cr.CaseRoutingId = cm.CaseRoutingId
   WHERE cr.CaseId = p_CaseId AND cm.UserId = p_UserId AND mr.RoleId = p_RoleId;
  SET v_ret = 0;
  SELECT v_ret;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseRoutingMemberRole(IN p_CaseRoutingMemberId BIGINT, IN p_RoleId BIGINT)
BEGIN
  SELECT r.RoleId, r.Name, r.WorkflowId FROM WorkflowCaseRoutingMemberRole mr JOIN WorkflowRole r ON r.RoleId = mr.RoleId
   WHERE mr.CaseRoutingMemberId = p_CaseRoutingMemberId AND mr.RoleId = p_RoleId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseRoutingMemberRoles(IN p_CaseRoutingMemberId BIGINT)
BEGIN
  SELECT r.RoleId, r.Name, r.WorkflowId FROM WorkflowCaseRoutingMemberRole mr JOIN WorkflowRole r ON r.RoleId = mr.RoleId
   WHERE mr.CaseRoutingMemberId = p_CaseRoutingMemberId ORDER BY r.RoleId;
END$$

CREATE OR REPLACE PROCEDURE GetWorkflowCaseRoutingActivity(IN p_CaseRoutingId BIGINT, IN p_ActivityId BIGINT)
BEGIN
  SELECT CaseRoutingActivityId, ActivityId, RequiresAllRespond FROM WorkflowCaseRoutingActivity
   WHERE CaseRoutingId = p_CaseRoutingId AND ActivityId = p_ActivityId;
END$$

DELIMITER ;
