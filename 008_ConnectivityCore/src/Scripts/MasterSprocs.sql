DELIMITER $$

CREATE OR REPLACE PROCEDURE CreateUser(IN p_Name VARCHAR(255), IN p_SystemName VARCHAR(255), IN p_PasswordHash VARCHAR(255),
  IN p_Salt VARCHAR(255), IN p_FirstName VARCHAR(255), IN p_LastName VARCHAR(255), IN p_Email VARCHAR(255),
  IN p_SuperUser TINYINT(1), IN p_CreateUserId BIGINT, IN p_Active TINYINT(1))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO UserGroup (IsGroup, Name, SystemName, PasswordHash, Salt, UserType, Active, FirstName, LastName,
                         CreateDate, CreateUserId, SuperUser, Email)
  VALUES (0, p_Name, p_SystemName, p_PasswordHash, p_Salt, 0, p_Active, p_FirstName, p_LastName,
          UTC_TIMESTAMP(), p_CreateUserId, p_SuperUser, p_Email);
  SET v_id = LAST_INSERT_ID();
  INSERT IGNORE INTO GroupMember (GroupId, MemberId)
    SELECT UserGroupId, v_id FROM UserGroup WHERE IsGroup = 1 AND SystemName = 'Everyone';
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE GetUserById(IN p_UserId BIGINT)
BEGIN
  SELECT UserGroupId, Name, SystemName, PasswordHash, Salt, UserType, Active, FirstName, LastName, CreateDate, CreateUserId, SuperUser, Email
    FROM UserGroup WHERE IsGroup = 0 AND UserGroupId = p_UserId;
END$$

CREATE OR REPLACE PROCEDURE GetUserByName(IN p_UserName VARCHAR(255))
BEGIN
  SELECT UserGroupId, Name, SystemName, PasswordHash, Salt, UserType, Active, FirstName, LastName, CreateDate, CreateUserId, SuperUser, Email
    FROM UserGroup WHERE IsGroup = 0 AND Name = p_UserName;
END$$

CREATE OR REPLACE PROCEDURE GetUserBySystemName(IN p_SystemName VARCHAR(255))
BEGIN
  SELECT UserGroupId, Name, SystemName, PasswordHash, Salt, UserType, Active, FirstName, LastName, CreateDate, CreateUserId, SuperUser, Email
    FROM UserGroup WHERE IsGroup = 0 AND IFNULL(SystemName, Name) = p_SystemName;
END$$

CREATE OR REPLACE PROCEDURE GetAllUsers()
BEGIN
  SELECT UserGroupId, Name, SystemName, PasswordHash, Salt, UserType, Active, FirstName, LastName, CreateDate, CreateUserId, SuperUser, Email
    FROM UserGroup WHERE IsGroup = 0 ORDER BY Name;
END$$

CREATE OR REPLACE PROCEDURE MIGRATE_GetAllUsers()
BEGIN
  CALL GetAllUsers();
END$$

CREATE OR REPLACE PROCEDURE GetUsersByPermission(IN p_PermissionId BIGINT)
BEGIN
  SELECT u.UserGroupId, u.Name, u.SystemName, u.PasswordHash, u.Salt, u.UserType, u.Active, u.FirstName, u.LastName,
         u.CreateDate, u.CreateUserId, u.SuperUser, u.Email
    FROM UserGroup u
   WHERE u.IsGroup = 0 AND u.UserGroupId IN (
     WITH RECURSIVE anc (MemberId, GroupId) AS (
       SELECT ug.UserGroupId, ug.UserGroupId FROM UserGroup ug WHERE ug.IsGroup = 0
       UNION
       SELECT a.MemberId, gm.GroupId FROM anc a JOIN GroupMember gm ON gm.MemberId = a.GroupId
         JOIN UserGroup g ON g.UserGroupId = gm.GroupId AND g.Active = 1
     )
     SELECT a.MemberId FROM anc a
       JOIN UserGroupRole ur ON ur.UserGroupId = a.GroupId
       JOIN RolePermission rp ON rp.RoleId = ur.RoleId
      WHERE rp.PermissionId = p_PermissionId)
   ORDER BY u.Name;
END$$

CREATE OR REPLACE PROCEDURE GetActiveAdminUsers()
BEGIN
  DECLARE v_count INT;
  DROP TEMPORARY TABLE IF EXISTS tmp_admins;
  CREATE TEMPORARY TABLE tmp_admins (UserId BIGINT NOT NULL PRIMARY KEY);
  INSERT IGNORE INTO tmp_admins (UserId)
    WITH RECURSIVE anc (MemberId, GroupId) AS (
      SELECT ug.UserGroupId, ug.UserGroupId FROM UserGroup ug WHERE ug.IsGroup = 0 AND ug.Active = 1
      UNION
      SELECT a.MemberId, gm.GroupId FROM anc a JOIN GroupMember gm ON gm.MemberId = a.GroupId
        JOIN UserGroup g ON g.UserGroupId = gm.GroupId AND g.Active = 1
    )
    SELECT a.MemberId FROM anc a
      JOIN UserGroupRole ur ON ur.UserGroupId = a.GroupId
      JOIN Role r ON r.RoleId = ur.RoleId
     WHERE r.SystemName = 'Administrator';
  SET v_count = (SELECT COUNT(*) FROM tmp_admins);
  SELECT v_count;
  SELECT UserId FROM tmp_admins;
  DROP TEMPORARY TABLE tmp_admins;
END$$

CREATE OR REPLACE PROCEDURE AdminUpdateUser(IN p_UserId BIGINT, IN p_UserName VARCHAR(255), IN p_FirstName VARCHAR(255),
  IN p_LastName VARCHAR(255), IN p_Email VARCHAR(255), IN p_Active TINYINT(1))
BEGIN
  UPDATE UserGroup SET Name = p_UserName, FirstName = p_FirstName, LastName = p_LastName, Email = p_Email, Active = p_Active
   WHERE IsGroup = 0 AND UserGroupId = p_UserId;
END$$

CREATE OR REPLACE PROCEDURE UpdateUser(IN p_UserId BIGINT, IN p_FirstName VARCHAR(255), IN p_LastName VARCHAR(255), IN p_Email VARCHAR(255))
BEGIN
  UPDATE UserGroup SET FirstName = p_FirstName, LastName = p_LastName, Email = p_Email
   WHERE IsGroup = 0 AND UserGroupId = p_UserId;
END$$

CREATE OR REPLACE PROCEDURE UpdatePassword(IN p_UserId BIGINT, IN p_PasswordHash VARCHAR(255), IN p_Salt VARCHAR(255))
BEGIN
  UPDATE UserGroup SET PasswordHash = p_PasswordHash, Salt = p_Salt WHERE IsGroup = 0 AND UserGroupId = p_UserId;
END$$

CREATE OR REPLACE PROCEDURE MIGRATE_UpdatePassword(IN p_UserId BIGINT, IN p_PasswordHash VARCHAR(255), IN p_Salt VARCHAR(255))
BEGIN
  CALL UpdatePassword(p_UserId, p_PasswordHash, p_Salt);
END$$

CREATE OR REPLACE PROCEDURE SetCreateUserID()
BEGIN
  DECLARE v_admin BIGINT;
  SET v_admin = (SELECT MIN(UserGroupId) FROM UserGroup WHERE IsGroup = 0 AND SystemName = 'Administrator');
  UPDATE UserGroup SET CreateUserId = v_admin WHERE CreateUserId = 0 AND v_admin IS NOT NULL;
END$$

CREATE OR REPLACE PROCEDURE AddGroup(IN p_Name VARCHAR(255), IN p_SystemName VARCHAR(255), IN p_EmailDL VARCHAR(255),
  IN p_CreateUserId BIGINT, IN p_Active TINYINT(1))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO UserGroup (IsGroup, Name, SystemName, Active, CreateDate, CreateUserId, EmailDL)
  VALUES (1, p_Name, p_SystemName, p_Active, UTC_TIMESTAMP(), p_CreateUserId, p_EmailDL);
  SET v_id = LAST_INSERT_ID();
  IF p_SystemName = 'Everyone' THEN
    INSERT IGNORE INTO GroupMember (GroupId, MemberId) SELECT v_id, UserGroupId FROM UserGroup WHERE IsGroup = 0;
  END IF;
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE migrate_CreateEveryoneGroup(IN p_Name VARCHAR(255))
BEGIN
  IF NOT EXISTS (SELECT 1 FROM UserGroup WHERE IsGroup = 1 AND SystemName = 'Everyone') THEN
    CALL AddGroup(p_Name, 'Everyone', '', 0, 1);
  END IF;
END$$

CREATE OR REPLACE PROCEDURE GetGroupById(IN p_GroupId BIGINT)
BEGIN
  SELECT UserGroupId, Name, SystemName, EmailDL, CreateDate, CreateUserId, Active
    FROM UserGroup WHERE IsGroup = 1 AND UserGroupId = p_GroupId;
END$$

CREATE OR REPLACE PROCEDURE GetGroupByName(IN p_GroupName VARCHAR(255))
BEGIN
  SELECT UserGroupId, Name, SystemName, EmailDL, CreateDate, CreateUserId, Active
    FROM UserGroup WHERE IsGroup = 1 AND Name = p_GroupName;
END$$

CREATE OR REPLACE PROCEDURE GetAllGroups()
BEGIN
  SELECT UserGroupId, Name, SystemName, EmailDL, CreateDate, CreateUserId, Active
    FROM UserGroup WHERE IsGroup = 1 ORDER BY Name;
END$$

CREATE OR REPLACE PROCEDURE UpdateGroup(IN p_GroupId BIGINT, IN p_GroupName VARCHAR(255), IN p_EmailDL VARCHAR(255), IN p_Active TINYINT(1))
BEGIN
  UPDATE UserGroup SET Name = p_GroupName, EmailDL = p_EmailDL, Active = p_Active
   WHERE IsGroup = 1 AND UserGroupId = p_GroupId;
  CALL GetGroupById(p_GroupId);
END$$

CREATE OR REPLACE PROCEDURE GetChildGroups(IN p_GroupId BIGINT)
BEGIN
  SELECT g.UserGroupId, g.Name, g.SystemName, g.EmailDL, g.CreateDate, g.CreateUserId, g.Active
    FROM GroupMember gm JOIN UserGroup g ON g.UserGroupId = gm.MemberId AND g.IsGroup = 1
   WHERE gm.GroupId = p_GroupId ORDER BY g.Name;
END$$

CREATE OR REPLACE PROCEDURE GetParentGroups(IN p_GroupId BIGINT)
BEGIN
  SELECT g.UserGroupId, g.Name, g.SystemName, g.EmailDL, g.CreateDate, g.CreateUserId, g.Active
    FROM GroupMember gm JOIN UserGroup g ON g.UserGroupId = gm.GroupId AND g.IsGroup = 1
   WHERE gm.MemberId = p_GroupId ORDER BY g.Name;
END$$

CREATE OR REPLACE PROCEDURE GetChildUsers(IN p_GroupId BIGINT)
BEGIN
  SELECT u.UserGroupId FROM GroupMember gm JOIN UserGroup u ON u.UserGroupId = gm.MemberId AND u.IsGroup = 0
   WHERE gm.GroupId = p_GroupId ORDER BY u.Name;
END$$

CREATE OR REPLACE PROCEDURE AddMemberToGroup(IN p_MemberId BIGINT, IN p_GroupId BIGINT)
BEGIN
  INSERT IGNORE INTO GroupMember (GroupId, MemberId) VALUES (p_GroupId, p_MemberId);
END$$

CREATE OR REPLACE PROCEDURE RemoveMemberFromGroup(IN p_MemberId BIGINT, IN p_GroupId BIGINT)
BEGIN
  DELETE FROM GroupMember WHERE GroupId = p_GroupId AND MemberId = p_MemberId;
END$$

CREATE OR REPLACE PROCEDURE migrate_SetUserGroupSystemName(IN p_LocalizedName VARCHAR(255), IN p_EnglishName VARCHAR(255), IN p_SystemName VARCHAR(255))
BEGIN
  UPDATE UserGroup SET SystemName = p_SystemName WHERE SystemName IS NULL AND (Name = p_LocalizedName OR Name = p_EnglishName);
END$$

CREATE OR REPLACE PROCEDURE AddRole(IN p_RoleName VARCHAR(255), IN p_SystemName VARCHAR(255), IN p_Description VARCHAR(1024))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO Role (Name, SystemName, Description) VALUES (p_RoleName, p_SystemName, IFNULL(p_Description, ''));
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE migrate_SetRoleSystemName(IN p_LocalizedName VARCHAR(255), IN p_EnglishName VARCHAR(255), IN p_SystemName VARCHAR(255))
BEGIN
  UPDATE Role SET SystemName = p_SystemName WHERE SystemName IS NULL AND (Name = p_LocalizedName OR Name = p_EnglishName);
END$$

CREATE OR REPLACE PROCEDURE GetAllRoles()
BEGIN
  SELECT RoleId, Name, SystemName, Description FROM Role ORDER BY Name;
END$$

CREATE OR REPLACE PROCEDURE GetRoleById(IN p_RoleId BIGINT)
BEGIN
  SELECT RoleId, Name, SystemName, Description FROM Role WHERE RoleId = p_RoleId;
END$$

CREATE OR REPLACE PROCEDURE GetRoleBySystemName(IN p_SystemName VARCHAR(255))
BEGIN
  SELECT RoleId, Name, SystemName, Description FROM Role WHERE SystemName = p_SystemName;
END$$

CREATE OR REPLACE PROCEDURE GetUserRoles(IN p_UserGroupId BIGINT)
BEGIN
  SELECT r.RoleId, r.Name, r.SystemName, r.Description
    FROM UserGroupRole ur JOIN Role r ON r.RoleId = ur.RoleId
   WHERE ur.UserGroupId = p_UserGroupId ORDER BY r.Name;
END$$

CREATE OR REPLACE PROCEDURE AddUserRole(IN p_UserGroupId BIGINT, IN p_RoleId BIGINT)
BEGIN
  INSERT IGNORE INTO UserGroupRole (UserGroupId, RoleId) VALUES (p_UserGroupId, p_RoleId);
END$$

CREATE OR REPLACE PROCEDURE RemoveUserRole(IN p_UserGroupId BIGINT, IN p_RoleId BIGINT)
BEGIN
  DELETE FROM UserGroupRole WHERE UserGroupId = p_UserGroupId AND RoleId = p_RoleId;
END$$

CREATE OR REPLACE PROCEDURE AddPermission(IN p_PermissionId BIGINT, IN p_Name VARCHAR(255), IN p_RoleIds TEXT)
BEGIN
  INSERT INTO Permission (PermissionId, Name) VALUES (p_PermissionId, p_Name)
    ON DUPLICATE KEY UPDATE Name = p_Name;
  INSERT IGNORE INTO RolePermission (RoleId, PermissionId)
    SELECT RoleId, p_PermissionId FROM Role WHERE FIND_IN_SET(RoleId, IFNULL(p_RoleIds, '')) > 0;
END$$

CREATE OR REPLACE PROCEDURE GetRolePermissions(IN p_RoleId BIGINT)
BEGIN
  SELECT p.PermissionId, p.Name FROM RolePermission rp JOIN Permission p ON p.PermissionId = rp.PermissionId
   WHERE rp.RoleId = p_RoleId ORDER BY p.PermissionId;
END$$

CREATE OR REPLACE PROCEDURE migrate_DeletePermissionFromRole(IN p_SystemRoleName VARCHAR(255), IN p_PermissionId BIGINT)
BEGIN
  DELETE rp FROM RolePermission rp JOIN Role r ON r.RoleId = rp.RoleId
   WHERE r.SystemName = p_SystemRoleName AND rp.PermissionId = p_PermissionId;
END$$

CREATE OR REPLACE PROCEDURE InitializeKnowledgeVault(IN p_UserId BIGINT, IN p_Name VARCHAR(255), IN p_VaultGuid VARCHAR(36), IN p_KernelVersion INT)
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO KnowledgeVault (Name, Description, VaultGuid, KernelVersion, CreateDate, CreateUserId)
  VALUES (p_Name, '', p_VaultGuid, p_KernelVersion, UTC_TIMESTAMP(), p_UserId);
  SET v_id = LAST_INSERT_ID();
  INSERT IGNORE INTO KnowledgeVaultUserGroup (VaultId, UserGroupId, CreateUserId, CreateDate)
    SELECT v_id, UserGroupId, p_UserId, UTC_TIMESTAMP() FROM UserGroup WHERE UserGroupId = p_UserId;
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE DeleteKnowledgeVault(IN p_VaultId BIGINT)
BEGIN
  DELETE FROM KnowledgeVaultUserGroup WHERE VaultId = p_VaultId;
  DELETE FROM FullContentInfo WHERE VaultId = p_VaultId;
  DELETE s FROM VaultSite s JOIN KnowledgeVault v ON v.VaultGuid = s.VaultGuid WHERE v.VaultId = p_VaultId;
  DELETE r FROM ReplicationSchedule r JOIN KnowledgeVault v ON v.VaultGuid = r.VaultGuid WHERE v.VaultId = p_VaultId;
  DELETE FROM KnowledgeVault WHERE VaultId = p_VaultId;
END$$

CREATE OR REPLACE PROCEDURE GetAllKnowledgeVaults(IN p_Server VARCHAR(255))
BEGIN
  -- The third column is the vault's file store at the site (KnowledgeVaults reads it as the NTFS root).
  SELECT v.VaultId, v.Name, IFNULL(vs.FSPath, ''), v.VaultGuid, v.CreateDate, v.CreateUserId
    FROM KnowledgeVault v
    LEFT JOIN VaultSite vs ON vs.VaultGuid = v.VaultGuid AND vs.Server = p_Server ORDER BY v.Name;
END$$

CREATE OR REPLACE PROCEDURE GetKnowledgeVaultById(IN p_VaultId BIGINT, IN p_Server VARCHAR(255))
BEGIN
  SELECT v.VaultId, v.Name, IFNULL(vs.FSPath, ''), v.VaultGuid, v.CreateDate, v.CreateUserId
    FROM KnowledgeVault v
    LEFT JOIN VaultSite vs ON vs.VaultGuid = v.VaultGuid AND vs.Server = p_Server WHERE v.VaultId = p_VaultId;
END$$

CREATE OR REPLACE PROCEDURE GetKnowledgeVaultByName(IN p_Name VARCHAR(255), IN p_Server VARCHAR(255))
BEGIN
  SELECT v.VaultId, v.Name, IFNULL(vs.FSPath, ''), v.VaultGuid, v.CreateDate, v.CreateUserId
    FROM KnowledgeVault v
    LEFT JOIN VaultSite vs ON vs.VaultGuid = v.VaultGuid AND vs.Server = p_Server WHERE v.Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE GetKnowledgeVaultByGuid(IN p_VaultGuid VARCHAR(36), IN p_Server VARCHAR(255))
BEGIN
  SELECT v.VaultId, v.Name, IFNULL(vs.FSPath, ''), v.VaultGuid, v.CreateDate, v.CreateUserId
    FROM KnowledgeVault v
    LEFT JOIN VaultSite vs ON vs.VaultGuid = v.VaultGuid AND vs.Server = p_Server WHERE v.VaultGuid = p_VaultGuid;
END$$

CREATE OR REPLACE PROCEDURE GetUserKnowledgeVaults(IN p_UserGroupId BIGINT, IN p_Server VARCHAR(255))
BEGIN
  SELECT v.VaultId, v.Name, IFNULL(vs.FSPath, ''), v.VaultGuid, v.CreateDate, v.CreateUserId
    FROM KnowledgeVaultUserGroup vu JOIN KnowledgeVault v ON v.VaultId = vu.VaultId
    LEFT JOIN VaultSite vs ON vs.VaultGuid = v.VaultGuid AND vs.Server = p_Server
   WHERE vu.UserGroupId = p_UserGroupId ORDER BY v.Name;
END$$

CREATE OR REPLACE PROCEDURE AddUserToVault(IN p_UserId BIGINT, IN p_VaultId BIGINT, IN p_CreateUserId BIGINT)
BEGIN
  INSERT IGNORE INTO KnowledgeVaultUserGroup (VaultId, UserGroupId, CreateUserId, CreateDate)
  VALUES (p_VaultId, p_UserId, p_CreateUserId, UTC_TIMESTAMP());
END$$

CREATE OR REPLACE PROCEDURE AddGroupToVault(IN p_GroupId BIGINT, IN p_VaultId BIGINT, IN p_CreateUserId BIGINT)
BEGIN
  CALL AddUserToVault(p_GroupId, p_VaultId, p_CreateUserId);
END$$

CREATE OR REPLACE PROCEDURE DeleteUserFromVault(IN p_UserId BIGINT, IN p_VaultId BIGINT)
BEGIN
  DELETE FROM KnowledgeVaultUserGroup WHERE VaultId = p_VaultId AND UserGroupId = p_UserId;
END$$

CREATE OR REPLACE PROCEDURE DeleteGroupFromVault(IN p_GroupId BIGINT, IN p_VaultId BIGINT)
BEGIN
  CALL DeleteUserFromVault(p_GroupId, p_VaultId);
END$$

CREATE OR REPLACE PROCEDURE AddAllUsersToVault(IN p_VaultName VARCHAR(255), IN p_CreateUserId BIGINT)
BEGIN
  INSERT IGNORE INTO KnowledgeVaultUserGroup (VaultId, UserGroupId, CreateUserId, CreateDate)
    SELECT v.VaultId, u.UserGroupId, p_CreateUserId, UTC_TIMESTAMP()
      FROM KnowledgeVault v JOIN UserGroup u ON u.IsGroup = 0
     WHERE v.Name = p_VaultName;
END$$

CREATE OR REPLACE PROCEDURE GetFullContentInfo(IN p_VaultId BIGINT, IN p_Server VARCHAR(255))
BEGIN
  SELECT CatalogName, Enabled FROM FullContentInfo WHERE VaultId = p_VaultId AND Server = p_Server;
END$$

CREATE OR REPLACE PROCEDURE SetFullContentInfo(IN p_VaultId BIGINT, IN p_Server VARCHAR(255), IN p_CatalogName VARCHAR(255), IN p_Enabled TINYINT(1))
BEGIN
  INSERT INTO FullContentInfo (VaultId, Server, CatalogName, Enabled) VALUES (p_VaultId, p_Server, p_CatalogName, p_Enabled)
    ON DUPLICATE KEY UPDATE CatalogName = p_CatalogName, Enabled = p_Enabled;
END$$

CREATE OR REPLACE PROCEDURE InitializeKnowledgeLibrary(IN p_UserId BIGINT, IN p_Name VARCHAR(255), IN p_LibraryGuid VARCHAR(36),
  IN p_PartitionId VARCHAR(255), IN p_ParentId INT)
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO KnowledgeLibrary (Name, LibraryGuid, PartitionId, ParentId, CreateDate, CreateUserId)
  VALUES (p_Name, p_LibraryGuid, p_PartitionId, p_ParentId, UTC_TIMESTAMP(), p_UserId);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE DeleteKnowledgeLibrary(IN p_Name VARCHAR(255))
BEGIN
  DELETE FROM KnowledgeLibrary WHERE Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE UpdateKnowledgeLibrary(IN p_LibraryId BIGINT, IN p_LibraryGuid VARCHAR(36), IN p_PartitionId VARCHAR(255))
BEGIN
  UPDATE KnowledgeLibrary SET LibraryGuid = p_LibraryGuid, PartitionId = p_PartitionId WHERE LibraryId = p_LibraryId;
END$$

CREATE OR REPLACE PROCEDURE GetAllKnowledgeLibraries()
BEGIN
  SELECT LibraryId, Name, LibraryGuid, PartitionId, CreateDate, CreateUserId FROM KnowledgeLibrary ORDER BY Name;
END$$

CREATE OR REPLACE PROCEDURE GetKnowledgeLibraryById(IN p_LibraryId BIGINT)
BEGIN
  SELECT LibraryId, Name, LibraryGuid, PartitionId, CreateDate, CreateUserId FROM KnowledgeLibrary WHERE LibraryId = p_LibraryId;
END$$

CREATE OR REPLACE PROCEDURE GetKnowledgeLibraryByName(IN p_Name VARCHAR(255))
BEGIN
  SELECT LibraryId, Name, LibraryGuid, PartitionId, CreateDate, CreateUserId FROM KnowledgeLibrary WHERE Name = p_Name;
END$$

CREATE OR REPLACE PROCEDURE GetKnowledgeLibraryByGuid(IN p_LibraryGuid VARCHAR(36), IN p_PartitionId VARCHAR(255))
BEGIN
  SELECT LibraryId, Name, LibraryGuid, PartitionId, CreateDate, CreateUserId FROM KnowledgeLibrary
   WHERE LibraryGuid = p_LibraryGuid AND (p_PartitionId IS NULL OR PartitionId = p_PartitionId);
END$$

CREATE OR REPLACE PROCEDURE GetKnowledgeLibrariesByPartition(IN p_PartitionId VARCHAR(255))
BEGIN
  SELECT LibraryId, Name, LibraryGuid, PartitionId, CreateDate, CreateUserId FROM KnowledgeLibrary
   WHERE PartitionId = p_PartitionId ORDER BY Name;
END$$

CREATE OR REPLACE PROCEDURE AddLibraryPartition(IN p_PartitionId VARCHAR(255), IN p_DisplayName VARCHAR(255))
BEGIN
  INSERT INTO LibraryPartition (PartitionId, DisplayName) VALUES (p_PartitionId, p_DisplayName)
    ON DUPLICATE KEY UPDATE DisplayName = p_DisplayName;
END$$

CREATE OR REPLACE PROCEDURE AddLibraryPartitionUpdate(IN p_FromPartitionId VARCHAR(255), IN p_ToPartitionId VARCHAR(255))
BEGIN
  INSERT IGNORE INTO LibraryPartitionUpdate (FromPartitionId, ToPartitionId) VALUES (p_FromPartitionId, p_ToPartitionId);
END$$

CREATE OR REPLACE PROCEDURE GetAllLibraryPartitions()
BEGIN
  SELECT PartitionId, DisplayName FROM LibraryPartition ORDER BY PartitionId;
  SELECT FromPartitionId, ToPartitionId FROM LibraryPartitionUpdate;
END$$

CREATE OR REPLACE PROCEDURE GetLibraryPartition(IN p_PartitionId VARCHAR(255))
BEGIN
  SELECT PartitionId, DisplayName FROM LibraryPartition WHERE PartitionId = p_PartitionId;
  SELECT FromPartitionId, ToPartitionId FROM LibraryPartitionUpdate WHERE FromPartitionId = p_PartitionId;
END$$

CREATE OR REPLACE PROCEDURE GetLibraryPartitionFamily(IN p_PartitionId VARCHAR(255))
BEGIN
  SELECT p.PartitionId, p.DisplayName FROM LibraryPartition p
   WHERE p.PartitionId = p_PartitionId
      OR p.PartitionId IN (SELECT FromPartitionId FROM LibraryPartitionUpdate WHERE ToPartitionId = p_PartitionId)
   ORDER BY p.PartitionId <> p_PartitionId, p.PartitionId;
  SELECT FromPartitionId, ToPartitionId FROM LibraryPartitionUpdate WHERE FromPartitionId = p_PartitionId;
END$$

CREATE OR REPLACE PROCEDURE AddSite(IN p_Server VARCHAR(255), IN p_Port INT, IN p_UserName VARCHAR(255), IN p_PublicKey TEXT)
BEGIN
  INSERT INTO Site (Server, Port, Description, PublicKey, UserName, CreateUserId, Enabled)
  VALUES (p_Server, p_Port, '', IFNULL(p_PublicKey, ''), p_UserName, 0, 1)
    ON DUPLICATE KEY UPDATE Port = p_Port, UserName = p_UserName;
END$$

CREATE OR REPLACE PROCEDURE MIGRATEsite(IN p_Server VARCHAR(255), IN p_Port INT, IN p_UserName VARCHAR(255), IN p_PublicKey TEXT)
BEGIN
  CALL AddSite(p_Server, p_Port, p_UserName, p_PublicKey);
END$$

CREATE OR REPLACE PROCEDURE GetAllSites()
BEGIN
  -- Column 6 is the port: Sites.BuildSite hands it to Site's port.
  SELECT SiteId, Server, Description, PublicKey, UserName, Port, Enabled FROM Site ORDER BY Server;
END$$

CREATE OR REPLACE PROCEDURE GetSite(IN p_Server VARCHAR(255))
BEGIN
  SELECT SiteId, Server, Description, PublicKey, UserName, Port, Enabled FROM Site WHERE Server = p_Server;
END$$

CREATE OR REPLACE PROCEDURE UpdateSite(IN p_Server VARCHAR(255), IN p_Description VARCHAR(1024), IN p_PublicKey TEXT, IN p_Enabled TINYINT(1))
BEGIN
  UPDATE Site SET Description = IFNULL(p_Description, ''), PublicKey = IFNULL(p_PublicKey, ''), Enabled = p_Enabled
   WHERE Server = p_Server;
END$$

CREATE OR REPLACE PROCEDURE RemoveSite(IN p_Server VARCHAR(255))
BEGIN
  DELETE FROM ReplicationSchedule WHERE Server = p_Server;
  DELETE FROM VaultSite WHERE Server = p_Server;
  DELETE FROM SiteAccess WHERE Server = p_Server;
  DELETE FROM Site WHERE Server = p_Server;
END$$

CREATE OR REPLACE PROCEDURE GetAllVaultSites(IN p_Server VARCHAR(255))
BEGIN
  SELECT s.Server, s.VaultGuid, s.FSPath, s.LastReplication, v.Name, s.Enabled
    FROM VaultSite s LEFT JOIN KnowledgeVault v ON v.VaultGuid = s.VaultGuid
   WHERE s.Server = p_Server;
END$$

CREATE OR REPLACE PROCEDURE GetVaultSite(IN p_Server VARCHAR(255), IN p_VaultGuid VARCHAR(36))
BEGIN
  SELECT s.Server, s.VaultGuid, s.FSPath, s.LastReplication, v.Name, s.Enabled
    FROM VaultSite s LEFT JOIN KnowledgeVault v ON v.VaultGuid = s.VaultGuid
   WHERE s.Server = p_Server AND s.VaultGuid = p_VaultGuid;
END$$

CREATE OR REPLACE PROCEDURE GetVaultSiteByFSPath(IN p_Server VARCHAR(255), IN p_FSPath VARCHAR(1024))
BEGIN
  SELECT s.Server, s.VaultGuid, s.FSPath, s.LastReplication, v.Name, s.Enabled
    FROM VaultSite s LEFT JOIN KnowledgeVault v ON v.VaultGuid = s.VaultGuid
   WHERE s.Server = p_Server AND s.FSPath = p_FSPath;
END$$

CREATE OR REPLACE PROCEDURE GetVaultSiteByName(IN p_Server VARCHAR(255), IN p_VaultName VARCHAR(255))
BEGIN
  SELECT s.Server, s.VaultGuid, s.FSPath, s.LastReplication, v.Name, s.Enabled
    FROM VaultSite s JOIN KnowledgeVault v ON v.VaultGuid = s.VaultGuid
   WHERE s.Server = p_Server AND v.Name = p_VaultName;
END$$

CREATE OR REPLACE PROCEDURE SetVaultSite(IN p_Server VARCHAR(255), IN p_VaultGuid VARCHAR(36), IN p_FSPath VARCHAR(1024), IN p_Enabled TINYINT(1))
BEGIN
  INSERT INTO VaultSite (Server, VaultGuid, FSPath, Enabled) VALUES (p_Server, p_VaultGuid, p_FSPath, p_Enabled)
    ON DUPLICATE KEY UPDATE FSPath = p_FSPath, Enabled = p_Enabled;
END$$

CREATE OR REPLACE PROCEDURE DisableVaultSites(IN p_VaultGuid VARCHAR(36))
BEGIN
  UPDATE VaultSite SET Enabled = 0 WHERE VaultGuid = p_VaultGuid;
END$$

CREATE OR REPLACE PROCEDURE SetLastReplicVaultSite(IN p_Server VARCHAR(255), IN p_VaultGuid VARCHAR(36), IN p_LastReplication DATETIME)
BEGIN
  UPDATE VaultSite SET LastReplication = p_LastReplication WHERE Server = p_Server AND VaultGuid = p_VaultGuid;
END$$

CREATE OR REPLACE PROCEDURE AddReplicationSchedule(IN p_Server VARCHAR(255), IN p_VaultGuid VARCHAR(36), IN p_NextReplication DATETIME,
  IN p_Frequency BIGINT, IN p_ValidateOnly TINYINT(1))
BEGIN
  INSERT INTO ReplicationSchedule (Server, VaultGuid, NextReplication, Frequency, ValidateOnly)
  VALUES (p_Server, p_VaultGuid, p_NextReplication, p_Frequency, p_ValidateOnly);
END$$

CREATE OR REPLACE PROCEDURE GetReplicationSchedule(IN p_Server VARCHAR(255), IN p_VaultGuid VARCHAR(36), IN p_IncludeNonRecurring TINYINT(1))
BEGIN
  SELECT ScheduleId, NextReplication, Frequency, ValidateOnly FROM ReplicationSchedule
   WHERE Server = p_Server AND VaultGuid = p_VaultGuid AND (Frequency > 0 OR p_IncludeNonRecurring = 1)
   ORDER BY NextReplication;
END$$

CREATE OR REPLACE PROCEDURE DeleteReplicationSchedule(IN p_Server VARCHAR(255), IN p_VaultGuid VARCHAR(36), IN p_IncludeNonRecurring TINYINT(1))
BEGIN
  DELETE FROM ReplicationSchedule
   WHERE Server = p_Server AND VaultGuid = p_VaultGuid AND (Frequency > 0 OR p_IncludeNonRecurring = 1);
END$$

CREATE OR REPLACE PROCEDURE UpdateReplicationSchedule(IN p_ScheduleId BIGINT, IN p_NextReplication DATETIME)
BEGIN
  IF p_NextReplication IS NULL THEN
    DELETE FROM ReplicationSchedule WHERE ScheduleId = p_ScheduleId;
  ELSE
    UPDATE ReplicationSchedule SET NextReplication = p_NextReplication WHERE ScheduleId = p_ScheduleId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE CreateBackupHistory(IN p_BackupDate DATETIME, IN p_BackupFolder VARCHAR(1024), IN p_PostBackupId CHAR(36))
BEGIN
  INSERT INTO BackupHistory (BackupDate, BackupFolder, PostBackupId) VALUES (p_BackupDate, p_BackupFolder, p_PostBackupId);
END$$

CREATE OR REPLACE PROCEDURE GetBackupHistory()
BEGIN
  SELECT BackupId, BackupDate, BackupFolder, PostBackupId FROM BackupHistory ORDER BY BackupDate;
END$$

CREATE OR REPLACE PROCEDURE DeleteBackupHistory()
BEGIN
  DELETE FROM BackupHistory;
END$$

CREATE OR REPLACE PROCEDURE GetBackupsCount()
BEGIN
  DECLARE v INT;
  SET v = (SELECT COUNT(*) FROM BackupHistory);
  SELECT v;
END$$

CREATE OR REPLACE PROCEDURE GetIncrementalBackupRestoreInfo()
BEGIN
  DECLARE v_count INT;
  DECLARE v_days INT;
  SET v_count = (SELECT COUNT(*) FROM BackupHistory);
  SET v_days = IFNULL((SELECT DATEDIFF(UTC_TIMESTAMP(), MAX(BackupDate)) FROM BackupHistory), 0);
  SELECT v_count, v_days;
END$$

CREATE OR REPLACE PROCEDURE CreateKnowledgeVaultDatabase(IN p_DatabaseName VARCHAR(255), IN p_DataFile VARCHAR(1024), IN p_LogFile VARCHAR(1024))
BEGIN
  SET @s = CONCAT('CREATE DATABASE `', REPLACE(p_DatabaseName, '`', '``'), '` CHARACTER SET utf8mb4');
  PREPARE st FROM @s;
  EXECUTE st;
  DEALLOCATE PREPARE st;
END$$

-- A database backup in its plainest form: one file on the database server (p_BackupPath), written with
-- INTO DUMPFILE: a header line naming the database and the description, then every row of each of its
-- tables as an INSERT statement. The schema comes from the install scripts; RESTORE (given T-SQL) can't
-- read it back here.
CREATE OR REPLACE PROCEDURE BackupDb(IN p_DatabaseName VARCHAR(255), IN p_BackupPath VARCHAR(1024), IN p_Description VARCHAR(1024))
BEGIN
  DECLARE v_done INT DEFAULT 0;
  DECLARE v_table VARCHAR(64);
  DECLARE c_tables CURSOR FOR
    SELECT TABLE_NAME FROM information_schema.TABLES
     WHERE TABLE_SCHEMA = p_DatabaseName AND TABLE_TYPE = 'BASE TABLE' ORDER BY TABLE_NAME;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_done = 1;
  IF NOT EXISTS (SELECT 1 FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = p_DatabaseName) THEN
    SIGNAL SQLSTATE '42000' SET MESSAGE_TEXT = 'BackupDb: no such database';
  END IF;
  SET SESSION group_concat_max_len = 1073741824;
  SET @kv_dump = CONCAT('-- backup of ', p_DatabaseName, ': ', IFNULL(p_Description, ''), '\n');
  OPEN c_tables;
  tables: LOOP
    FETCH c_tables INTO v_table;
    IF v_done = 1 THEN LEAVE tables; END IF;
    SET @kv_cols = (SELECT GROUP_CONCAT(CONCAT('QUOTE(`', REPLACE(COLUMN_NAME, '`', '``'), '`)') ORDER BY ORDINAL_POSITION SEPARATOR ', ')
                      FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = p_DatabaseName AND TABLE_NAME = v_table);
    SET @kv_rows = NULL;
    SET @kv_stmt = CONCAT('SELECT GROUP_CONCAT(CONCAT(''INSERT INTO `', REPLACE(v_table, '`', '``'), '` VALUES ('', CONCAT_WS('','', ',
                          @kv_cols, '), '');'') SEPARATOR ''\n'') INTO @kv_rows FROM `', REPLACE(p_DatabaseName, '`', '``'), '`.`',
                          REPLACE(v_table, '`', '``'), '`');
    PREPARE kv_st FROM @kv_stmt;
    EXECUTE kv_st;
    DEALLOCATE PREPARE kv_st;
    IF @kv_rows IS NOT NULL THEN
      SET @kv_dump = CONCAT(@kv_dump, @kv_rows, '\n');
    END IF;
  END LOOP;
  CLOSE c_tables;
  SET @kv_stmt = CONCAT('SELECT @kv_dump INTO DUMPFILE ', QUOTE(p_BackupPath));
  PREPARE kv_st FROM @kv_stmt;
  EXECUTE kv_st;
  DEALLOCATE PREPARE kv_st;
  SET @kv_dump = NULL;
END$$

-- Verifies a file of BackupDb: readable on the database server and starting with its header line.
CREATE OR REPLACE PROCEDURE VerifyDBBackup(IN p_BackupPath VARCHAR(1024))
BEGIN
  IF IFNULL(LEFT(LOAD_FILE(p_BackupPath), 13), '') <> '-- backup of ' THEN
    SIGNAL SQLSTATE '42000' SET MESSAGE_TEXT = 'VerifyDBBackup: the file is no readable database backup';
  END IF;
END$$

CREATE OR REPLACE PROCEDURE LockDatabase(IN p_DatabaseName VARCHAR(255), IN p_Server VARCHAR(255), OUT p_RETURN_VALUE INT)
BEGIN
  IF EXISTS (SELECT 1 FROM DatabaseLock
              WHERE (DatabaseName IS NULL OR p_DatabaseName IS NULL OR DatabaseName = p_DatabaseName)
                AND (Server IS NULL OR p_Server IS NULL OR Server = p_Server)) THEN
    SET p_RETURN_VALUE = 1;
  ELSE
    INSERT INTO DatabaseLock (DatabaseName, Server) VALUES (p_DatabaseName, p_Server);
    SELECT Name FROM KnowledgeVault WHERE p_DatabaseName IS NULL OR Name = p_DatabaseName
    UNION
    SELECT Name FROM KnowledgeLibrary WHERE p_DatabaseName IS NULL OR Name = p_DatabaseName;
    SET p_RETURN_VALUE = 0;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE RevokeSiteAccess(IN p_DatabaseName VARCHAR(255), IN p_Server VARCHAR(255))
BEGIN
  INSERT INTO SiteAccess (DatabaseName, Server, Revoked) VALUES (p_DatabaseName, IFNULL(p_Server, ''), 1)
    ON DUPLICATE KEY UPDATE Revoked = 1;
END$$

CREATE OR REPLACE PROCEDURE AllowSiteAccess(IN p_DatabaseName VARCHAR(255), IN p_Server VARCHAR(255), OUT p_RETURN_VALUE INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Site WHERE Server = p_Server) THEN
    SET p_RETURN_VALUE = 1;
  ELSEIF EXISTS (SELECT 1 FROM DatabaseLock
                  WHERE (DatabaseName IS NULL OR DatabaseName = p_DatabaseName)
                    AND (Server IS NULL OR Server = p_Server)) THEN
    SET p_RETURN_VALUE = 2;
  ELSEIF EXISTS (SELECT 1 FROM VaultSite s JOIN KnowledgeVault v ON v.VaultGuid = s.VaultGuid
                  WHERE v.Name = p_DatabaseName AND s.Server = p_Server AND s.Enabled = 0) THEN
    SET p_RETURN_VALUE = 3;
  ELSE
    DELETE FROM SiteAccess WHERE DatabaseName = p_DatabaseName AND Server IN (p_Server, '');
    SET p_RETURN_VALUE = 0;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE AddEvent(IN p_EventCategoryId CHAR(36), IN p_EventId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  INSERT INTO Event (EventId, EventCategoryId, Name) VALUES (p_EventId, p_EventCategoryId, p_Name)
    ON DUPLICATE KEY UPDATE Name = p_Name;
  SELECT p_EventId;
END$$

CREATE OR REPLACE PROCEDURE CreateSignaledEvent(IN p_EventCategoryId CHAR(36), IN p_EventId BIGINT, IN p_EntityId BIGINT, IN p_DatabaseId BIGINT,
  IN p_UserId BIGINT, IN p_EntityName VARCHAR(1024), IN p_EntityType VARCHAR(255), IN p_NameValuePairs TEXT, IN p_Ticket TEXT)
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO SignaledEvent (EventCategoryId, EventId, EntityId, DatabaseId, UserId, SignalDate, EntityName, EntityType, NameValuePairs, Ticket)
  VALUES (p_EventCategoryId, p_EventId, p_EntityId, p_DatabaseId, p_UserId, UTC_TIMESTAMP(), p_EntityName, p_EntityType, p_NameValuePairs, p_Ticket);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE DeleteSignaledEvent(IN p_SignaledEventId BIGINT)
BEGIN
  DELETE FROM SignaledEvent WHERE SignaledEventId = p_SignaledEventId;
  SELECT ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE ClearSignalEventMark(IN p_SignaledEventId BIGINT)
BEGIN
  UPDATE SignaledEvent SET Marked = 0 WHERE SignaledEventId = p_SignaledEventId;
  SELECT ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE CreateEventSubscription(IN p_EventCategoryId CHAR(36), IN p_EventId BIGINT, IN p_EntityId BIGINT, IN p_DatabaseId BIGINT,
  IN p_UserId BIGINT, IN p_SignaledEventId BIGINT)
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO EventSubscription (EventCategoryId, EventId, EntityId, DatabaseId, UserId, SignaledEventId)
  VALUES (p_EventCategoryId, p_EventId, p_EntityId, p_DatabaseId, p_UserId, p_SignaledEventId);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

CREATE OR REPLACE PROCEDURE DeleteEventSubscription(IN p_EventCategoryId CHAR(36), IN p_EventId BIGINT, IN p_EntityId BIGINT, IN p_DatabaseId BIGINT,
  IN p_UserId BIGINT, IN p_SignaledEventId BIGINT)
BEGIN
  DELETE FROM EventSubscription
   WHERE EventCategoryId = p_EventCategoryId AND EventId = p_EventId AND EntityId = p_EntityId
     AND DatabaseId = p_DatabaseId AND UserId = p_UserId AND SignaledEventId = p_SignaledEventId;
  SELECT ROW_COUNT();
END$$

CREATE OR REPLACE PROCEDURE EventSubscriptionExists(IN p_EventCategoryId CHAR(36), IN p_EventId BIGINT, IN p_EntityId BIGINT, IN p_DatabaseId BIGINT,
  IN p_UserId BIGINT, IN p_SignaledEventId BIGINT)
BEGIN
  DECLARE v INT;
  SET v = (SELECT COUNT(*) FROM EventSubscription
            WHERE EventCategoryId = p_EventCategoryId AND EventId = p_EventId AND EntityId = p_EntityId
              AND DatabaseId = p_DatabaseId AND UserId = p_UserId AND SignaledEventId = p_SignaledEventId);
  SELECT v;
END$$

CREATE OR REPLACE PROCEDURE GetSignaledEventsAndMark(IN p_EventCategoryId CHAR(36))
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_sig;
  CREATE TEMPORARY TABLE tmp_sig (SignaledEventId BIGINT NOT NULL PRIMARY KEY);
  INSERT INTO tmp_sig SELECT SignaledEventId FROM SignaledEvent WHERE EventCategoryId = p_EventCategoryId AND Marked = 0;
  SELECT se.SignaledEventId, se.EventCategoryId, se.EventId, se.EntityId, se.DatabaseId, se.SignalDate, se.EntityName, se.EntityType,
         se.NameValuePairs, se.Ticket, IFNULL(e.Name, ''), su.FirstName, su.LastName, IFNULL(v.Name, '')
    FROM tmp_sig t JOIN SignaledEvent se ON se.SignaledEventId = t.SignaledEventId
    LEFT JOIN Event e ON e.EventId = se.EventId AND e.EventCategoryId = se.EventCategoryId
    LEFT JOIN UserGroup su ON su.UserGroupId = se.UserId
    LEFT JOIN KnowledgeVault v ON v.VaultId = se.DatabaseId
   ORDER BY se.SignaledEventId;
  UPDATE SignaledEvent se JOIN tmp_sig t ON t.SignaledEventId = se.SignaledEventId SET se.Marked = 1;
  DROP TEMPORARY TABLE tmp_sig;
END$$

CREATE OR REPLACE PROCEDURE GetSignaledSubscriptionsAndMark(IN p_EventCategoryId CHAR(36))
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_sig;
  CREATE TEMPORARY TABLE tmp_sig (SignaledEventId BIGINT NOT NULL PRIMARY KEY);
  INSERT INTO tmp_sig SELECT SignaledEventId FROM SignaledEvent WHERE EventCategoryId = p_EventCategoryId AND Marked = 0;
  SELECT s.EventId, s.EventCategoryId, s.EntityId, s.DatabaseId, s.UserId, IFNULL(v.Name, ''), u.FirstName, u.LastName, u.Email, se.SignaledEventId
    FROM tmp_sig t JOIN SignaledEvent se ON se.SignaledEventId = t.SignaledEventId
    JOIN EventSubscription s ON s.EventCategoryId = se.EventCategoryId AND s.EventId = se.EventId
                            AND s.EntityId = se.EntityId AND s.DatabaseId = se.DatabaseId AND s.SignaledEventId = 0
    LEFT JOIN UserGroup u ON u.UserGroupId = s.UserId
    LEFT JOIN KnowledgeVault v ON v.VaultId = s.DatabaseId;
  SELECT s.EventId, s.EventCategoryId, s.EntityId, s.DatabaseId, s.UserId, IFNULL(v.Name, ''), u.FirstName, u.LastName, u.Email, se.SignaledEventId
    FROM tmp_sig t JOIN SignaledEvent se ON se.SignaledEventId = t.SignaledEventId
    JOIN EventSubscription s ON s.SignaledEventId = se.SignaledEventId
    LEFT JOIN UserGroup u ON u.UserGroupId = s.UserId
    LEFT JOIN KnowledgeVault v ON v.VaultId = s.DatabaseId;
  SELECT se.SignaledEventId, se.EventCategoryId, se.EventId, se.EntityId, se.DatabaseId, se.SignalDate, se.EntityName, se.EntityType,
         se.NameValuePairs, se.Ticket, IFNULL(e.Name, ''), su.FirstName, su.LastName, IFNULL(v.Name, '')
    FROM tmp_sig t JOIN SignaledEvent se ON se.SignaledEventId = t.SignaledEventId
    LEFT JOIN Event e ON e.EventId = se.EventId AND e.EventCategoryId = se.EventCategoryId
    LEFT JOIN UserGroup su ON su.UserGroupId = se.UserId
    LEFT JOIN KnowledgeVault v ON v.VaultId = se.DatabaseId
   ORDER BY se.SignaledEventId;
  UPDATE SignaledEvent se JOIN tmp_sig t ON t.SignaledEventId = se.SignaledEventId SET se.Marked = 1;
  DROP TEMPORARY TABLE tmp_sig;
END$$

DELIMITER ;
