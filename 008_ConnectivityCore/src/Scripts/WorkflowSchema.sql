-- Workflow in a vault. The definitions (workflows, states, activities, roles, routings and their members) are
-- registered in the system database (WorkflowMasterSchema.sql, WorkflowService's RequiresSystem calls); a
-- vault's cases (RequiresVault calls) are its own tables here and read the definitions and users through
-- views of the same names over the system database. The system database is the one whose KnowledgeVault
-- table names this database (the vault's row is written before its scripts run), else the first one found (as for v_User).
DELIMITER $$
BEGIN NOT ATOMIC
  DECLARE v_done INT DEFAULT 0;
  DECLARE v_schema VARCHAR(64);
  DECLARE c_systems CURSOR FOR
    SELECT t.TABLE_SCHEMA FROM information_schema.TABLES t
      JOIN information_schema.TABLES u ON u.TABLE_SCHEMA = t.TABLE_SCHEMA AND u.TABLE_NAME = 'usergroup'
     WHERE t.TABLE_NAME = 'knowledgevault' AND t.TABLE_SCHEMA <> DATABASE() ORDER BY t.TABLE_SCHEMA;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_done = 1;
  SET @kv_wfsys = NULL;
  OPEN c_systems;
  systems: LOOP
    FETCH c_systems INTO v_schema;
    IF v_done = 1 THEN LEAVE systems; END IF;
    SET @kv_n = 0;
    SET @kv_stmt = CONCAT('SELECT COUNT(*) INTO @kv_n FROM `', REPLACE(v_schema, '`', '``'), '`.KnowledgeVault WHERE Name = DATABASE()');
    PREPARE kv_st FROM @kv_stmt;
    EXECUTE kv_st;
    DEALLOCATE PREPARE kv_st;
    IF @kv_n > 0 THEN
      SET @kv_wfsys = v_schema;
      LEAVE systems;
    END IF;
  END LOOP;
  CLOSE c_systems;
  IF @kv_wfsys IS NULL THEN
    SET @kv_wfsys = (SELECT MIN(t.TABLE_SCHEMA) FROM information_schema.TABLES t
                      JOIN information_schema.TABLES u ON u.TABLE_SCHEMA = t.TABLE_SCHEMA AND u.TABLE_NAME = 'usergroup'
                     WHERE t.TABLE_NAME = 'knowledgevault' AND t.TABLE_SCHEMA <> DATABASE());
  END IF;
END$$
DELIMITER ;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW Workflow AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.Workflow'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowState AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowState'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowActivity AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowActivity'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowRole AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowRole'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowStateActivity AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowStateActivity'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowActivityRole AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowActivityRole'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowRouting AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowRouting'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowRoutingActivity AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowRoutingActivity'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowRoutingMember AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowRoutingMember'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW WorkflowRoutingMemberRole AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.WorkflowRoutingMemberRole'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

SET @kv_stmt = IF(@kv_wfsys IS NULL, 'SELECT 1', CONCAT('CREATE OR REPLACE VIEW UserGroup AS SELECT * FROM `', REPLACE(@kv_wfsys, '`', '``'), '`.UserGroup'));
PREPARE kv_st FROM @kv_stmt;
EXECUTE kv_st;
DEALLOCATE PREPARE kv_st;

CREATE TABLE IF NOT EXISTS WorkflowCase (
  CaseId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  WorkflowId BIGINT NOT NULL,
  RoutingId BIGINT NOT NULL,
  ObjectId BIGINT NOT NULL,
  CurrentStateId BIGINT NOT NULL DEFAULT 0,
  KEY IX_WorkflowCase_Object (ObjectId)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS WorkflowCaseRouting (
  CaseRoutingId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CaseId BIGINT NOT NULL UNIQUE,
  RoutingId BIGINT NOT NULL
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS WorkflowCaseRoutingActivity (
  CaseRoutingActivityId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CaseRoutingId BIGINT NOT NULL,
  ActivityId BIGINT NOT NULL,
  RequiresAllRespond TINYINT(1) NOT NULL DEFAULT 0
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS WorkflowCaseRoutingMember (
  CaseRoutingMemberId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CaseRoutingId BIGINT NOT NULL,
  UserId BIGINT NOT NULL,
  RoutingMemberId BIGINT NOT NULL DEFAULT 0,
  UNIQUE KEY UX_WorkflowCaseRoutingMember (CaseRoutingId, UserId)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS WorkflowCaseRoutingMemberRole (
  CaseRoutingMemberId BIGINT NOT NULL,
  RoleId BIGINT NOT NULL,
  PRIMARY KEY (CaseRoutingMemberId, RoleId)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS WorkflowCaseActivityHistory (
  HistoryId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CaseId BIGINT NOT NULL,
  StateId BIGINT NOT NULL,
  ActivityId BIGINT NULL,
  CaseRoutingMemberId BIGINT NOT NULL,
  ActivityDate DATETIME NOT NULL,
  KEY IX_WorkflowCaseActivityHistory_Case (CaseId)
) ENGINE=InnoDB;
