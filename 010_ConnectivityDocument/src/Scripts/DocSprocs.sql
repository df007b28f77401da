-- Document service procedures (vault database) for MariaDB, run by DesignVaultServiceInstall.
-- Parameters are positional (the callers set them by index); a result set's columns are in the order
-- the 010 builders read them. The file row (FileBuilder) is v_DocFile's 23 columns plus the name of
-- this site when the version is here (IterSite). Status codes are typed INT variables.

DELIMITER $$

-- ---------------------------------------------------------------- helpers (not called by the code)

-- fills tmp_DocXml(Idx, Id1, Id2, Id3, Txt) from the elements p_Elem of p_Xml: attributes p_A1, p_A2, p_A3
-- (numbers) and p_T (attribute, or child element text when it starts with '/')
CREATE OR REPLACE PROCEDURE Doc_XmlRows(IN p_Xml LONGTEXT, IN p_Elem VARCHAR(64), IN p_A1 VARCHAR(64), IN p_A2 VARCHAR(64), IN p_A3 VARCHAR(64), IN p_T VARCHAR(64))
BEGIN
  DECLARE v_n INT;
  DECLARE v_i INT DEFAULT 1;
  DECLARE v_p VARCHAR(200);
  DROP TEMPORARY TABLE IF EXISTS tmp_DocXml;
  CREATE TEMPORARY TABLE tmp_DocXml (Idx INT NOT NULL, Id1 BIGINT NULL, Id2 BIGINT NULL, Id3 BIGINT NULL, Txt VARCHAR(4000) NULL);
  SET v_n = CAST(ExtractValue(COALESCE(p_Xml, ''), CONCAT('count(//', p_Elem, ')')) AS SIGNED);
  WHILE v_i <= v_n DO
    SET v_p = CONCAT('//', p_Elem, '[', v_i, ']');
    INSERT INTO tmp_DocXml (Idx, Id1, Id2, Id3, Txt) VALUES (v_i - 1,
      CAST(NULLIF(ExtractValue(p_Xml, CONCAT(v_p, '/@', p_A1)), '') AS SIGNED),
      IF(p_A2 IS NULL, NULL, CAST(NULLIF(ExtractValue(p_Xml, CONCAT(v_p, '/@', p_A2)), '') AS SIGNED)),
      IF(p_A3 IS NULL, NULL, CAST(NULLIF(ExtractValue(p_Xml, CONCAT(v_p, '/@', p_A3)), '') AS SIGNED)),
      IF(p_T IS NULL, NULL, ExtractValue(p_Xml, CONCAT(v_p, IF(LEFT(p_T, 1) = '/', p_T, CONCAT('/@', p_T))))));
    SET v_i = v_i + 1;
  END WHILE;
END$$

CREATE OR REPLACE PROCEDURE Doc_NewEntity(IN p_ClassId BIGINT, IN p_UserId BIGINT, IN p_Date DATETIME, IN p_Active TINYINT(1), OUT p_Id BIGINT)
BEGIN
  INSERT INTO Entity (EntityClassId, CreateDate, CreateUserId, Active) VALUES (p_ClassId, COALESCE(p_Date, UTC_TIMESTAMP()), p_UserId, COALESCE(p_Active, 1));
  SET p_Id = LAST_INSERT_ID();
END$$

-- removes one file version with its links
CREATE OR REPLACE PROCEDURE Doc_DeleteIteration(IN p_IterationId BIGINT)
BEGIN
  DELETE FROM FileAssociation WHERE FromId = p_IterationId OR ToId = p_IterationId;
  DELETE FROM LabelFile WHERE FileIterationId = p_IterationId;
  DELETE FROM IterSite WHERE IterationId = p_IterationId;
  DELETE FROM Property WHERE EntityId = p_IterationId;
  DELETE FROM FileIteration WHERE FileIterationId = p_IterationId;
  DELETE FROM Iteration WHERE IterationId = p_IterationId;
  DELETE FROM Entity WHERE EntityId = p_IterationId;
END$$

-- removes a file master and all its versions
CREATE OR REPLACE PROCEDURE Doc_DeleteMaster(IN p_MasterId BIGINT)
BEGIN
  DECLARE v_id BIGINT;
  DECLARE v_done INT DEFAULT 0;
  DECLARE cur CURSOR FOR SELECT IterationId FROM Iteration WHERE MasterId = p_MasterId;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_done = 1;
  OPEN cur;
  l: LOOP
    FETCH cur INTO v_id;
    IF v_done THEN LEAVE l; END IF;
    CALL Doc_DeleteIteration(v_id);
  END LOOP;
  CLOSE cur;
  DELETE FROM Association WHERE (ToId = p_MasterId OR FromId = p_MasterId);
  DELETE FROM FileMaster WHERE FileMasterId = p_MasterId;
  DELETE FROM Master WHERE MasterId = p_MasterId;
  DELETE FROM Property WHERE EntityId = p_MasterId;
  DELETE FROM Entity WHERE EntityId = p_MasterId;
END$$

-- tmp_DocFolders(FolderId): p_FolderId and every folder below it
CREATE OR REPLACE PROCEDURE Doc_Subtree(IN p_FolderId BIGINT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_DocFolders;
  CREATE TEMPORARY TABLE tmp_DocFolders (FolderId BIGINT NOT NULL PRIMARY KEY);
  INSERT INTO tmp_DocFolders (FolderId)
    WITH RECURSIVE t AS (SELECT FolderId FROM Folder WHERE FolderId = p_FolderId
                         UNION SELECT c.FolderId FROM Folder c JOIN t ON c.ParentFolderId = t.FolderId)
    SELECT FolderId FROM t;
END$$

-- sets FullName of p_FolderId's subtree from its parent's
CREATE OR REPLACE PROCEDURE Doc_RenameSubtree(IN p_FolderId BIGINT)
BEGIN
  UPDATE Folder f JOIN (
    WITH RECURSIVE t AS (SELECT fo.FolderId, CAST(CONCAT(p.FullName, '/', fo.FolderName) AS CHAR(2000)) AS FullName
                           FROM Folder fo JOIN Folder p ON p.FolderId = fo.ParentFolderId WHERE fo.FolderId = p_FolderId
                         UNION ALL SELECT c.FolderId, CONCAT(t.FullName, '/', c.FolderName) FROM Folder c JOIN t ON c.ParentFolderId = t.FolderId)
    SELECT FolderId, FullName FROM t) n ON n.FolderId = f.FolderId
  SET f.FullName = n.FullName;
END$$

-- tmp_DocAssoc(GroupIdx, FileAssociationId), tmp_DocAssocFile(GroupIdx, FileIterationId): the associations
-- reached from p_FileId upward (parents) and/or downward (children), recursively when asked
CREATE OR REPLACE PROCEDURE Doc_CollectAssociations(IN p_Group BIGINT, IN p_FileId BIGINT, IN p_Parents TINYINT(1), IN p_Children TINYINT(1),
  IN p_Recurse TINYINT(1), IN p_IncludeHidden TINYINT(1))
BEGIN
  IF p_Children THEN
    INSERT IGNORE INTO tmp_DocAssoc (GroupIdx, FileAssociationId)
      WITH RECURSIVE d AS (SELECT a.FileAssociationId, a.ToId, 1 AS Lvl FROM FileAssociation a WHERE a.FromId = p_FileId
                           UNION SELECT a.FileAssociationId, a.ToId, d.Lvl + 1 FROM FileAssociation a JOIN d ON a.FromId = d.ToId
                           WHERE p_Recurse AND d.Lvl < 64)
      SELECT DISTINCT p_Group, d.FileAssociationId FROM d;
  END IF;
  IF p_Parents THEN
    INSERT IGNORE INTO tmp_DocAssoc (GroupIdx, FileAssociationId)
      WITH RECURSIVE u AS (SELECT a.FileAssociationId, a.FromId, 1 AS Lvl FROM FileAssociation a WHERE a.ToId = p_FileId
                           UNION SELECT a.FileAssociationId, a.FromId, u.Lvl + 1 FROM FileAssociation a JOIN u ON a.ToId = u.FromId
                           WHERE p_Recurse AND u.Lvl < 64)
      SELECT DISTINCT p_Group, u.FileAssociationId FROM u;
  END IF;
  IF NOT p_IncludeHidden THEN
    DELETE t FROM tmp_DocAssoc t JOIN FileAssociation a ON a.FileAssociationId = t.FileAssociationId
      JOIN Iteration i ON i.IterationId = a.ToId JOIN FileMaster fm ON fm.FileMasterId = i.MasterId
      WHERE t.GroupIdx = p_Group AND fm.Hidden = 1;
  END IF;
  INSERT IGNORE INTO tmp_DocAssocFile (GroupIdx, FileIterationId) VALUES (p_Group, p_FileId);
  INSERT IGNORE INTO tmp_DocAssocFile (GroupIdx, FileIterationId)
    SELECT p_Group, a.FromId FROM FileAssociation a JOIN tmp_DocAssoc t ON t.FileAssociationId = a.FileAssociationId WHERE t.GroupIdx = p_Group;
  INSERT IGNORE INTO tmp_DocAssocFile (GroupIdx, FileIterationId)
    SELECT p_Group, a.ToId FROM FileAssociation a JOIN tmp_DocAssoc t ON t.FileAssociationId = a.FileAssociationId WHERE t.GroupIdx = p_Group;
END$$

CREATE OR REPLACE PROCEDURE Doc_StartAssociations()
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_DocAssoc;
  DROP TEMPORARY TABLE IF EXISTS tmp_DocAssocFile;
  CREATE TEMPORARY TABLE tmp_DocAssoc (GroupIdx BIGINT NOT NULL, FileAssociationId BIGINT NOT NULL, PRIMARY KEY (GroupIdx, FileAssociationId));
  CREATE TEMPORARY TABLE tmp_DocAssocFile (GroupIdx BIGINT NOT NULL, FileIterationId BIGINT NOT NULL, PRIMARY KEY (GroupIdx, FileIterationId));
END$$

-- file status of one master: 2 up to date, 1 needs updating (a child has a newer version than the one
-- the latest version points at, or a child needs updating); only when tracking is on
CREATE OR REPLACE PROCEDURE Doc_CalculateStatus(IN p_MasterId BIGINT)
BEGIN
  DECLARE v_track VARCHAR(4000);
  DECLARE v_stale INT DEFAULT 0;
  SET v_track = (SELECT OptionValue FROM KnowledgeOption WHERE OptionName = 'DesignService.TrackStatus');
  IF LOWER(COALESCE(v_track, 'false')) = 'true' THEN
    SELECT COUNT(*) INTO v_stale FROM Master m
      JOIN FileAssociation a ON a.FromId = m.TipIterationId AND a.IsDependency = 1
      JOIN Iteration ci ON ci.IterationId = a.ToId
      JOIN Master cm ON cm.MasterId = ci.MasterId
      JOIN FileMaster cfm ON cfm.FileMasterId = cm.MasterId
     WHERE m.MasterId = p_MasterId AND (cm.TipCommittedIterationId <> ci.IterationId OR cfm.FileStatus = 1);
    UPDATE FileMaster SET FileStatus = IF(v_stale > 0, 1, 2) WHERE FileMasterId = p_MasterId;
  END IF;
END$$

-- 1 when the vault option "Unique File Name Required" is on and the latest version of another file master than
-- p_MasterId is named p_Name
CREATE OR REPLACE FUNCTION Doc_NameTaken(p_Name VARCHAR(255), p_MasterId BIGINT) RETURNS TINYINT(1) READS SQL DATA
  RETURN LOWER(COALESCE((SELECT OptionValue FROM KnowledgeOption WHERE OptionName = 'Unique File Name Required'), 'false')) = 'true'
    AND EXISTS (SELECT 1 FROM v_DocLatestFile WHERE FileName = p_Name AND NOT (FileMasterId <=> p_MasterId))$$

-- ---------------------------------------------------------------- folders

CREATE OR REPLACE PROCEDURE GetFolderRoot()
BEGIN
  SELECT * FROM v_DocFolder WHERE ParentFolderId IS NULL ORDER BY FolderId LIMIT 1;
END$$

CREATE OR REPLACE PROCEDURE GetFolderById(IN p_FolderId BIGINT)
BEGIN
  SELECT * FROM v_DocFolder WHERE FolderId = p_FolderId;
END$$

CREATE OR REPLACE PROCEDURE GetFolderByPath(IN p_Path VARCHAR(2000))
BEGIN
  SELECT * FROM v_DocFolder WHERE FullName = TRIM(TRAILING '/' FROM p_Path) OR (p_Path = '$/' AND ParentFolderId IS NULL);
END$$

CREATE OR REPLACE PROCEDURE GetChildFolders(IN p_FolderId BIGINT, IN p_Recurse TINYINT(1))
BEGIN
  IF p_Recurse THEN
    CALL Doc_Subtree(p_FolderId);
    SELECT f.* FROM v_DocFolder f JOIN tmp_DocFolders t ON t.FolderId = f.FolderId WHERE f.FolderId <> p_FolderId ORDER BY f.FullName;
  ELSE
    SELECT * FROM v_DocFolder WHERE ParentFolderId = p_FolderId ORDER BY FolderName;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE GetFolderByName(IN p_ParentFolderId BIGINT, IN p_FolderName VARCHAR(255))
BEGIN
  SELECT * FROM v_DocFolder WHERE ParentFolderId = p_ParentFolderId AND FolderName = p_FolderName;
END$$

CREATE OR REPLACE PROCEDURE GetFoldersByFileMasterId(IN p_FileMasterId BIGINT)
BEGIN
  SELECT f.* FROM v_DocFolder f JOIN v_DocFolderFile l ON l.FolderId = f.FolderId WHERE l.FileMasterId = p_FileMasterId ORDER BY f.FullName;
END$$

CREATE OR REPLACE PROCEDURE CheckRootFolderExistsForChildFolderId(IN p_ChildFolderId BIGINT)
BEGIN
  SELECT r.* FROM v_DocFolder r
   WHERE r.ParentFolderId IS NULL AND EXISTS (SELECT 1 FROM Folder c WHERE c.FolderId = p_ChildFolderId);
END$$

CREATE OR REPLACE PROCEDURE GetDescendantFolderIds(IN p_Xml LONGTEXT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_DocDesc;
  CREATE TEMPORARY TABLE tmp_DocDesc (FolderId BIGINT NOT NULL PRIMARY KEY);
  CALL Doc_XmlRows(p_Xml, 'ENTITY', 'EntityID', NULL, NULL, NULL);
  INSERT IGNORE INTO tmp_DocDesc (FolderId)
    WITH RECURSIVE t AS (SELECT f.FolderId FROM Folder f JOIN tmp_DocXml x ON f.ParentFolderId = x.Id1
                         UNION SELECT c.FolderId FROM Folder c JOIN t ON c.ParentFolderId = t.FolderId)
    SELECT FolderId FROM t;
  SELECT FolderId FROM tmp_DocDesc ORDER BY FolderId;
END$$

-- RS0 status: 0 added (RS1 the folder), 1 parent missing, 2 a folder of that name is there,
-- 3 a file of that name is there, 4 the name of the root
CREATE OR REPLACE PROCEDURE CreateFolder(IN p_Name VARCHAR(255), IN p_ParentId BIGINT, IN p_UserId BIGINT, IN p_IsActive TINYINT(1), IN p_IsLibrary TINYINT(1))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  DECLARE v_parentName VARCHAR(2000);
  DECLARE v_id BIGINT;
  SET v_parentName = (SELECT FullName FROM Folder WHERE FolderId = p_ParentId);
  IF v_parentName IS NULL THEN SET v_ret = 1;
  ELSEIF EXISTS (SELECT 1 FROM Folder WHERE ParentFolderId = p_ParentId AND FolderName = p_Name) THEN SET v_ret = 2;
  ELSEIF EXISTS (SELECT 1 FROM v_DocFolderFile l JOIN v_DocLatestFile f ON f.FileMasterId = l.FileMasterId
                  WHERE l.FolderId = p_ParentId AND f.FileName = p_Name) THEN SET v_ret = 3;
  ELSEIF p_Name = '$' THEN SET v_ret = 4;
  END IF;
  SELECT v_ret;
  IF v_ret = 0 THEN
    CALL Doc_NewEntity(5, p_UserId, UTC_TIMESTAMP(), p_IsActive, v_id);
    INSERT INTO Folder (FolderId, FolderName, FullName, ParentFolderId, IsLibrary) VALUES (v_id, p_Name, CONCAT(v_parentName, '/', p_Name), p_ParentId, p_IsLibrary);
    INSERT INTO Association (FromId, ToId, EntityClassId) VALUES (p_ParentId, v_id, 7);
    SELECT * FROM v_DocFolder WHERE FolderId = v_id;
  END IF;
END$$

-- rows of GetFolderDeleteRestrictions: 2 (LOCKED) a file below is checked out or locked,
-- 1 (NESTED_NOT_EMPTY) a file below is also in a folder outside, 3 the root
CREATE OR REPLACE PROCEDURE Doc_FolderDeleteRestrictions(IN p_FolderId BIGINT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_DocFolderRestr;
  CREATE TEMPORARY TABLE tmp_DocFolderRestr (Code INT NOT NULL, FileName VARCHAR(255) NOT NULL, Path VARCHAR(2000) NOT NULL);
  CALL Doc_Subtree(p_FolderId);
  INSERT INTO tmp_DocFolderRestr
    SELECT 3, fo.FolderName, fo.FullName FROM Folder fo WHERE fo.FolderId = p_FolderId AND fo.ParentFolderId IS NULL;
  INSERT INTO tmp_DocFolderRestr
    SELECT 2, f.FileName, fo.FullName FROM tmp_DocFolders t JOIN Folder fo ON fo.FolderId = t.FolderId
      JOIN v_DocFolderFile l ON l.FolderId = t.FolderId JOIN v_DocLatestFile f ON f.FileMasterId = l.FileMasterId
     WHERE f.CheckedOut = 1 OR f.Locked = 1;
END$$

CREATE OR REPLACE PROCEDURE GetFolderDeleteRestrictions(IN p_FolderId BIGINT)
BEGIN
  CALL Doc_FolderDeleteRestrictions(p_FolderId);
  SELECT Code, FileName, Path FROM tmp_DocFolderRestr;
END$$

-- RS0 one restriction row (code 0 PASS when deleted), RS1 the latest versions of the files removed
CREATE OR REPLACE PROCEDURE DeleteFolder(IN p_FolderId BIGINT, IN p_CheckRestrictions TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_code INT DEFAULT 0;
  DECLARE v_master BIGINT;
  DECLARE v_done INT DEFAULT 0;
  DECLARE cur CURSOR FOR SELECT FileMasterId FROM tmp_DocDelMasters;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_done = 1;
  IF NOT EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_FolderId) THEN
    SELECT CAST(3 AS INT) AS Code, '' AS FileName, '' AS Path;
  ELSE
    CALL Doc_FolderDeleteRestrictions(p_FolderId);
    IF NOT p_CheckRestrictions THEN DELETE FROM tmp_DocFolderRestr WHERE Code <> 3; END IF;
    IF EXISTS (SELECT 1 FROM tmp_DocFolderRestr) THEN
      SELECT Code, FileName, Path FROM tmp_DocFolderRestr ORDER BY Code DESC LIMIT 1;
    ELSE
      SELECT v_code AS Code, '' AS FileName, '' AS Path;
      DROP TEMPORARY TABLE IF EXISTS tmp_DocDelMasters;
      CREATE TEMPORARY TABLE tmp_DocDelMasters (FileMasterId BIGINT NOT NULL PRIMARY KEY);
      INSERT IGNORE INTO tmp_DocDelMasters SELECT l.FileMasterId FROM v_DocFolderFile l JOIN tmp_DocFolders t ON t.FolderId = l.FolderId;
      SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f JOIN tmp_DocDelMasters d ON d.FileMasterId = f.FileMasterId
        LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
       WHERE NOT EXISTS (SELECT 1 FROM v_DocFolderFile o LEFT JOIN tmp_DocFolders t ON t.FolderId = o.FolderId WHERE o.FileMasterId = d.FileMasterId AND t.FolderId IS NULL);
      DELETE a FROM Association a JOIN tmp_DocFolders t ON t.FolderId = a.FromId WHERE a.EntityClassId IN (6, 7);
      DELETE a FROM Association a JOIN tmp_DocFolders t ON t.FolderId = a.ToId WHERE a.EntityClassId = 7;
      DELETE lf FROM LabelFile lf JOIN tmp_DocFolders t ON t.FolderId = lf.FolderId;
      -- masters left in no folder go
      OPEN cur;
      l: LOOP
        FETCH cur INTO v_master;
        IF v_done THEN LEAVE l; END IF;
        IF NOT EXISTS (SELECT 1 FROM v_DocFolderFile WHERE FileMasterId = v_master) THEN CALL Doc_DeleteMaster(v_master); END IF;
      END LOOP;
      CLOSE cur;
      DELETE f FROM Folder f JOIN tmp_DocFolders t ON t.FolderId = f.FolderId;
      DELETE e FROM Entity e JOIN tmp_DocFolders t ON t.FolderId = e.EntityId;
    END IF;
  END IF;
END$$

-- restriction rows (code, offending folder id, name): 6 root, 7 bad folder, 8 the name is taken,
-- 9 a file below is checked out (its folder), 15 destination below the folder, 16 destination is the folder,
-- 17 a file of that name is in the destination (the destination)
CREATE OR REPLACE PROCEDURE Doc_FolderMoveRestrictions(IN p_FolderId BIGINT, IN p_NewParentId BIGINT, IN p_Name VARCHAR(255))
BEGIN
  DECLARE v_name VARCHAR(255);
  DROP TEMPORARY TABLE IF EXISTS tmp_DocRestr;
  CREATE TEMPORARY TABLE tmp_DocRestr (Code INT NOT NULL, OffendingId BIGINT NOT NULL, Param VARCHAR(2000) NULL);
  SET v_name = COALESCE(p_Name, (SELECT FolderName FROM Folder WHERE FolderId = p_FolderId));
  IF NOT EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_FolderId) THEN
    INSERT INTO tmp_DocRestr VALUES (7, p_FolderId, CAST(p_FolderId AS CHAR));
  ELSEIF NOT EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_NewParentId) THEN
    INSERT INTO tmp_DocRestr VALUES (7, p_NewParentId, CAST(p_NewParentId AS CHAR));
  ELSE
    INSERT INTO tmp_DocRestr SELECT 6, FolderId, FolderName FROM Folder WHERE FolderId = p_FolderId AND ParentFolderId IS NULL;
    IF p_NewParentId = p_FolderId THEN INSERT INTO tmp_DocRestr VALUES (16, p_FolderId, v_name); END IF;
    CALL Doc_Subtree(p_FolderId);
    INSERT INTO tmp_DocRestr SELECT 15, p_NewParentId, v_name FROM tmp_DocFolders WHERE FolderId = p_NewParentId AND FolderId <> p_FolderId;
    INSERT INTO tmp_DocRestr SELECT 8, FolderId, FolderName FROM Folder
      WHERE ParentFolderId = p_NewParentId AND FolderName = v_name AND FolderId <> p_FolderId;
    INSERT INTO tmp_DocRestr SELECT 17, l.FolderId, f.FileName FROM v_DocFolderFile l JOIN v_DocLatestFile f ON f.FileMasterId = l.FileMasterId
      WHERE l.FolderId = p_NewParentId AND f.FileName = v_name;
    IF p_Name IS NULL THEN
      INSERT INTO tmp_DocRestr SELECT 9, l.FolderId, f.FileName FROM tmp_DocFolders t JOIN v_DocFolderFile l ON l.FolderId = t.FolderId
        JOIN v_DocLatestFile f ON f.FileMasterId = l.FileMasterId WHERE f.CheckedOut = 1;
    END IF;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE GetFolderMoveRestrictions(IN p_FolderId BIGINT, IN p_NewParentFolderId BIGINT)
BEGIN
  CALL Doc_FolderMoveRestrictions(p_FolderId, p_NewParentFolderId, NULL);
  SELECT Code, OffendingId, Param FROM tmp_DocRestr;
END$$

CREATE OR REPLACE PROCEDURE GetFolderRenameRestrictions(IN p_FolderId BIGINT, IN p_ParentId BIGINT, IN p_FolderName VARCHAR(255))
BEGIN
  CALL Doc_FolderMoveRestrictions(p_FolderId, p_ParentId, p_FolderName);
  DELETE FROM tmp_DocRestr WHERE Code IN (15, 16) OR (Code = 6 AND p_FolderName = (SELECT FolderName FROM Folder WHERE FolderId = p_FolderId));
  SELECT Code, OffendingId, Param FROM tmp_DocRestr;
END$$

CREATE OR REPLACE PROCEDURE MoveFolder(IN p_FolderId BIGINT, IN p_NewParentFolderId BIGINT, IN p_UserId BIGINT)
BEGIN
  CALL Doc_FolderMoveRestrictions(p_FolderId, p_NewParentFolderId, NULL);
  IF NOT EXISTS (SELECT 1 FROM tmp_DocRestr) THEN
    UPDATE Folder SET ParentFolderId = p_NewParentFolderId WHERE FolderId = p_FolderId;
    UPDATE Association SET FromId = p_NewParentFolderId WHERE ToId = p_FolderId AND EntityClassId = 7;
    CALL Doc_RenameSubtree(p_FolderId);
  END IF;
  SELECT Code, OffendingId, Param FROM tmp_DocRestr;
END$$

CREATE OR REPLACE PROCEDURE UpdateFolder(IN p_FolderId BIGINT, IN p_FolderName VARCHAR(255), IN p_ParentId BIGINT, IN p_CreateDate DATETIME,
  IN p_CreateUserId BIGINT, IN p_Active TINYINT(1), IN p_Library TINYINT(1), IN p_FullPath VARCHAR(2000))
BEGIN
  CALL Doc_FolderMoveRestrictions(p_FolderId, COALESCE(p_ParentId, (SELECT ParentFolderId FROM Folder WHERE FolderId = p_FolderId)), p_FolderName);
  DELETE FROM tmp_DocRestr WHERE Code IN (15, 16) OR (Code IN (6, 7) AND p_FolderName = (SELECT FolderName FROM Folder WHERE FolderId = p_FolderId));
  IF p_ParentId IS NULL OR p_ParentId < 0 THEN DELETE FROM tmp_DocRestr WHERE Code = 7; END IF;
  IF NOT EXISTS (SELECT 1 FROM tmp_DocRestr) THEN
    UPDATE Folder SET FolderName = p_FolderName, IsLibrary = p_Library, FullUncPath = p_FullPath WHERE FolderId = p_FolderId;
    UPDATE Entity SET Active = p_Active WHERE EntityId = p_FolderId;
    IF EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_FolderId AND ParentFolderId IS NOT NULL) THEN
      CALL Doc_RenameSubtree(p_FolderId);
    END IF;
  END IF;
  SELECT Code, OffendingId, Param FROM tmp_DocRestr;
END$$

-- ---------------------------------------------------------------- files in folders

-- RS0 status: 0 added (RS1 the file), 1 folder missing, 2 a file of that name is in the folder,
-- 3 a folder of that name is there, 6 unique file names are required and another file has the name
CREATE OR REPLACE PROCEDURE AddFile(IN p_FolderId BIGINT, IN p_Active INT, IN p_Comment TEXT, IN p_CreateUserId BIGINT, IN p_LocalSpec VARCHAR(2000),
  IN p_Name VARCHAR(255), IN p_ModDate DATETIME, IN p_Checksum INT, IN p_FileSize BIGINT, IN p_BomXml LONGTEXT, IN p_FileClass BIGINT,
  IN p_Hidden TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  DECLARE v_master BIGINT;
  DECLARE v_iter BIGINT;
  DECLARE v_now DATETIME;
  SET v_now = UTC_TIMESTAMP();
  IF NOT EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_FolderId) THEN SET v_ret = 1;
  ELSEIF EXISTS (SELECT 1 FROM v_DocFolderFile l JOIN v_DocLatestFile f ON f.FileMasterId = l.FileMasterId
                  WHERE l.FolderId = p_FolderId AND f.FileName = p_Name) THEN SET v_ret = 2;
  ELSEIF EXISTS (SELECT 1 FROM Folder WHERE ParentFolderId = p_FolderId AND FolderName = p_Name) THEN SET v_ret = 3;
  ELSEIF Doc_NameTaken(p_Name, NULL) THEN SET v_ret = 6;
  END IF;
  SELECT v_ret;
  IF v_ret = 0 THEN
    CALL Doc_NewEntity(9, p_CreateUserId, v_now, 1, v_master);
    CALL Doc_NewEntity(10, p_CreateUserId, v_now, p_Active <> 0, v_iter);
    INSERT INTO Master (MasterId, TipIterationId, TipCommittedIterationId) VALUES (v_master, v_iter, v_iter);
    INSERT INTO Iteration (IterationId, MasterId, IterationNumber, Comment) VALUES (v_iter, v_master, 1, p_Comment);
    INSERT INTO FileMaster (FileMasterId, FileClassification, Hidden) VALUES (v_master, COALESCE(p_FileClass, 0), COALESCE(p_Hidden, 0));
    INSERT INTO FileIteration (FileIterationId, FileName, CheckinDate, ModDate, Checksum, FileSize, BomXml)
      VALUES (v_iter, p_Name, v_now, p_ModDate, p_Checksum, p_FileSize, NULLIF(p_BomXml, ''));
    INSERT INTO Association (FromId, ToId, EntityClassId) VALUES (p_FolderId, v_master, 6);
    IF p_SiteName IS NOT NULL THEN
      INSERT IGNORE INTO IterSite (Server, IterationId, Checksum) VALUES (p_SiteName, v_iter, p_Checksum);
    END IF;
    SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
     WHERE f.FileIterationId = v_iter;
  END IF;
END$$

-- restriction rows (code, info, child master, parent master): 2 checked out, 1 a version of another file
-- outside the set uses it
CREATE OR REPLACE PROCEDURE GetFileDeleteRestrictions(IN p_Xml LONGTEXT)
BEGIN
  CALL Doc_XmlRows(p_Xml, 'ENTITY', 'FileMasterID', 'FolderID', NULL, NULL);
  DROP TEMPORARY TABLE IF EXISTS tmp_DocDelSet;
  CREATE TEMPORARY TABLE tmp_DocDelSet (FileMasterId BIGINT NOT NULL PRIMARY KEY);
  INSERT IGNORE INTO tmp_DocDelSet SELECT Id1 FROM tmp_DocXml;
  SELECT CAST(2 AS INT) AS Code, f.FileName AS Info, f.FileMasterId AS ChildId, CAST(NULL AS SIGNED) AS ParentId
    FROM v_DocLatestFile f JOIN tmp_DocDelSet d ON d.FileMasterId = f.FileMasterId WHERE f.CheckedOut = 1
  UNION ALL
  SELECT DISTINCT CAST(1 AS INT), pf.FileName, ci.MasterId, pi.MasterId
    FROM Iteration ci JOIN tmp_DocDelSet d ON d.FileMasterId = ci.MasterId
    JOIN FileAssociation a ON a.ToId = ci.IterationId
    JOIN Iteration pi ON pi.IterationId = a.FromId
    JOIN FileIteration pf ON pf.FileIterationId = pi.IterationId
   WHERE pi.MasterId NOT IN (SELECT FileMasterId FROM tmp_DocDelSet);
END$$

-- masters ordered parents first
CREATE OR REPLACE PROCEDURE GetFileDeleteOrder(IN p_Xml LONGTEXT)
BEGIN
  CALL Doc_XmlRows(p_Xml, 'ENTITY', 'EntityID', NULL, NULL, NULL);
  SELECT x.Id1 FROM tmp_DocXml x
   ORDER BY (SELECT COUNT(*) FROM Iteration ci JOIN FileAssociation a ON a.ToId = ci.IterationId WHERE ci.MasterId = x.Id1), x.Idx;
END$$

-- RS0 one restriction row (0 SUCCESS, 2 CHECKED_OUT, 1 DELETE_FILE: used by another file), RS1 the file
-- when its master was removed with its last folder
CREATE OR REPLACE PROCEDURE DeleteFileFromFolder(IN p_FileMasterId BIGINT, IN p_FolderId BIGINT, IN p_CheckRestrictions TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_code INT DEFAULT 0;
  DECLARE v_info VARCHAR(255) DEFAULT '';
  DECLARE v_parent BIGINT DEFAULT NULL;
  SET v_info = COALESCE((SELECT FileName FROM v_DocLatestFile WHERE FileMasterId = p_FileMasterId), '');
  IF p_CheckRestrictions THEN
    IF EXISTS (SELECT 1 FROM FileMaster WHERE FileMasterId = p_FileMasterId AND CheckedOut = 1) THEN SET v_code = 2;
    ELSE
      SELECT pi.MasterId INTO v_parent FROM Iteration ci JOIN FileAssociation a ON a.ToId = ci.IterationId
        JOIN Iteration pi ON pi.IterationId = a.FromId WHERE ci.MasterId = p_FileMasterId AND pi.MasterId <> p_FileMasterId LIMIT 1;
      IF v_parent IS NOT NULL THEN SET v_code = 1; END IF;
    END IF;
  END IF;
  SELECT v_code AS Code, v_info AS Info, p_FileMasterId AS ChildId, v_parent AS ParentId;
  IF v_code = 0 THEN
    SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
     WHERE f.FileMasterId = p_FileMasterId AND NOT EXISTS (SELECT 1 FROM v_DocFolderFile WHERE FileMasterId = p_FileMasterId AND FolderId <> p_FolderId);
    DELETE FROM Association WHERE FromId = p_FolderId AND ToId = p_FileMasterId AND EntityClassId = 6;
    DELETE lf FROM LabelFile lf JOIN Iteration i ON i.IterationId = lf.FileIterationId WHERE lf.FolderId = p_FolderId AND i.MasterId = p_FileMasterId;
    IF NOT EXISTS (SELECT 1 FROM v_DocFolderFile WHERE FileMasterId = p_FileMasterId) THEN
      CALL Doc_DeleteMaster(p_FileMasterId);
    END IF;
  END IF;
END$$

-- RS0: 0 moved, 1 folder missing, 2 no latest file, 3 a file of that name is in the destination,
-- 9 the file is in the destination already
CREATE OR REPLACE PROCEDURE MoveFile(IN p_FileMasterId BIGINT, IN p_SourceFolderId BIGINT, IN p_DestinationFolderId BIGINT, IN p_CreateUser BIGINT, IN p_Active TINYINT(1))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  DECLARE v_name VARCHAR(255);
  SET v_name = (SELECT FileName FROM v_DocLatestFile WHERE FileMasterId = p_FileMasterId);
  IF NOT EXISTS (SELECT 1 FROM v_DocFolderFile WHERE FolderId = p_SourceFolderId AND FileMasterId = p_FileMasterId)
     OR NOT EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_DestinationFolderId) THEN SET v_ret = 1;
  ELSEIF v_name IS NULL THEN SET v_ret = 2;
  ELSEIF EXISTS (SELECT 1 FROM v_DocFolderFile WHERE FolderId = p_DestinationFolderId AND FileMasterId = p_FileMasterId) THEN SET v_ret = 9;
  ELSEIF EXISTS (SELECT 1 FROM v_DocFolderFile l JOIN v_DocLatestFile f ON f.FileMasterId = l.FileMasterId
                  WHERE l.FolderId = p_DestinationFolderId AND f.FileName = v_name) THEN SET v_ret = 3;
  END IF;
  IF v_ret = 0 THEN
    UPDATE Association SET FromId = p_DestinationFolderId WHERE FromId = p_SourceFolderId AND ToId = p_FileMasterId AND EntityClassId = 6;
  END IF;
  SELECT v_ret;
END$$

-- RS0: 0 shared, 1 folder missing, 2 no latest file, 3 a file of that name is in the folder,
-- 4 checked out, 5 locked, 7 the file is in the folder already
CREATE OR REPLACE PROCEDURE ShareFile(IN p_FileMasterId BIGINT, IN p_FolderId BIGINT, IN p_CreateUser BIGINT, IN p_Active TINYINT(1))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  DECLARE v_name VARCHAR(255);
  SET v_name = (SELECT FileName FROM v_DocLatestFile WHERE FileMasterId = p_FileMasterId);
  IF NOT EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_FolderId) THEN SET v_ret = 1;
  ELSEIF v_name IS NULL THEN SET v_ret = 2;
  ELSEIF EXISTS (SELECT 1 FROM v_DocFolderFile WHERE FolderId = p_FolderId AND FileMasterId = p_FileMasterId) THEN SET v_ret = 7;
  ELSEIF EXISTS (SELECT 1 FROM v_DocFolderFile l JOIN v_DocLatestFile f ON f.FileMasterId = l.FileMasterId
                  WHERE l.FolderId = p_FolderId AND f.FileName = v_name) THEN SET v_ret = 3;
  ELSEIF EXISTS (SELECT 1 FROM FileMaster WHERE FileMasterId = p_FileMasterId AND Locked = 1) THEN SET v_ret = 5;
  END IF;
  IF v_ret = 0 THEN
    INSERT INTO Association (FromId, ToId, EntityClassId) VALUES (p_FolderId, p_FileMasterId, 6);
  END IF;
  SELECT v_ret;
END$$

-- rows (code, id, name): 1 a file of the new name is in one of the file's folders, or in any folder when unique
-- file names are required
CREATE OR REPLACE PROCEDURE GetFileRenameRestrictions(IN p_FileMasterId BIGINT, IN p_NewFileName VARCHAR(255))
BEGIN
  SELECT CAST(1 AS INT) AS Code, o.FileMasterId, fo.FullName
    FROM v_DocLatestFile o JOIN v_DocFolderFile ol ON ol.FileMasterId = o.FileMasterId JOIN Folder fo ON fo.FolderId = ol.FolderId
   WHERE o.FileName = p_NewFileName AND o.FileMasterId <> p_FileMasterId
     AND (Doc_NameTaken(p_NewFileName, p_FileMasterId) OR ol.FolderId IN (SELECT FolderId FROM v_DocFolderFile WHERE FileMasterId = p_FileMasterId));
END$$

-- ---------------------------------------------------------------- file lookups

CREATE OR REPLACE PROCEDURE GetAllFileVersions(IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName ORDER BY f.FileMasterId, f.IterationNumber;
END$$

CREATE OR REPLACE PROCEDURE GetFileById(IN p_FileIterationId BIGINT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName WHERE f.FileIterationId = p_FileIterationId;
END$$

CREATE OR REPLACE PROCEDURE GetFilesByIds(IN p_Xml LONGTEXT, IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_XmlRows(p_Xml, 'Id', 'id', NULL, NULL, NULL);
  SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN tmp_DocXml x ON x.Id1 = f.FileIterationId ORDER BY x.Idx;
END$$

CREATE OR REPLACE PROCEDURE GetFileByVersion(IN p_FileMasterId BIGINT, IN p_IterationNumber INT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName WHERE f.FileMasterId = p_FileMasterId AND f.IterationNumber = p_IterationNumber;
END$$

CREATE OR REPLACE PROCEDURE GetFilesByMasterId(IN p_FileMasterId BIGINT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName WHERE f.FileMasterId = p_FileMasterId ORDER BY f.IterationNumber;
END$$

CREATE OR REPLACE PROCEDURE GetLatestFileByMasterId(IN p_FileMasterId BIGINT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName WHERE f.FileMasterId = p_FileMasterId;
END$$

CREATE OR REPLACE PROCEDURE GetLatestFilesByMasterIds(IN p_Xml LONGTEXT, IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_XmlRows(p_Xml, 'MASTER', 'MasterID', 'Rank', NULL, NULL);
  SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN tmp_DocXml x ON x.Id1 = f.FileMasterId ORDER BY x.Id2, x.Idx;
END$$

CREATE OR REPLACE PROCEDURE GetLatestFilesByFolderId(IN p_FolderId BIGINT, IN p_IncludeHidden TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN v_DocFolderFile l ON l.FileMasterId = f.FileMasterId
   WHERE l.FolderId = p_FolderId AND (p_IncludeHidden OR f.Hidden = 0) ORDER BY f.FileName;
END$$

CREATE OR REPLACE PROCEDURE GetLatestFilesByFolderIds(IN p_Xml LONGTEXT, IN p_IncludeHidden TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_XmlRows(p_Xml, 'Folder', 'RecordID', 'FolderID', NULL, NULL);
  IF EXISTS (SELECT 1 FROM tmp_DocXml x WHERE NOT EXISTS (SELECT 1 FROM Folder fo WHERE fo.FolderId = x.Id2)) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'FOLDER_COUNT_MISMATCH';
  END IF;
  SELECT x.Id1 AS RecordId, f.*, s.Server AS OnSite FROM tmp_DocXml x
    JOIN v_DocFolderFile l ON l.FolderId = x.Id2 JOIN v_DocLatestFile f ON f.FileMasterId = l.FileMasterId
    LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
   WHERE p_IncludeHidden OR f.Hidden = 0 ORDER BY x.Idx, f.FileName;
END$$

CREATE OR REPLACE PROCEDURE GetLatestFileByFolderIdAndFileName(IN p_FolderId BIGINT, IN p_FileName VARCHAR(255), IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN v_DocFolderFile l ON l.FileMasterId = f.FileMasterId WHERE l.FolderId = p_FolderId AND f.FileName = p_FileName;
END$$

CREATE OR REPLACE PROCEDURE FindFileByFolderNameAndChecksum(IN p_FolderId BIGINT, IN p_FileName VARCHAR(255), IN p_Checksum INT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN v_DocFolderFile l ON l.FileMasterId = f.FileMasterId
   WHERE l.FolderId = p_FolderId AND f.FileName = p_FileName AND f.Checksum = p_Checksum ORDER BY f.IterationNumber DESC;
END$$

CREATE OR REPLACE PROCEDURE FindFileByPathAndChecksum(IN p_FilePath VARCHAR(2000), IN p_Checksum INT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN v_DocFolderFile l ON l.FileMasterId = f.FileMasterId JOIN Folder fo ON fo.FolderId = l.FolderId
   WHERE CONCAT(fo.FullName, '/', f.FileName) = p_FilePath AND f.Checksum = p_Checksum ORDER BY f.IterationNumber DESC;
END$$

-- file row + folder path + folder id
CREATE OR REPLACE PROCEDURE FindFilePathsByNameAndChecksum(IN p_FileName VARCHAR(255), IN p_Checksum INT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite, fo.FullName AS FolderPath, fo.FolderId FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN v_DocFolderFile l ON l.FileMasterId = f.FileMasterId JOIN Folder fo ON fo.FolderId = l.FolderId
   WHERE f.FileName = p_FileName AND f.Checksum = p_Checksum  ORDER BY fo.FullName, f.IterationNumber;
END$$

CREATE OR REPLACE PROCEDURE FindFilesByFoldersNamesAndChecksums(IN p_Xml LONGTEXT, IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_XmlRows(p_Xml, 'Filter', 'FilterID', 'FolderID', 'Checksum', '/Filename');
  SELECT t.Id1 AS FilterId, f.*, s.Server AS OnSite FROM tmp_DocXml t
    JOIN v_DocFolderFile l ON l.FolderId = t.Id2 JOIN v_DocFile f ON f.FileMasterId = l.FileMasterId
    LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
   WHERE f.FileName = t.Txt AND f.Checksum = t.Id3 ORDER BY t.Idx, f.IterationNumber DESC;
END$$

CREATE OR REPLACE PROCEDURE GetLatestFilePathsByName(IN p_FileName VARCHAR(255), IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite, fo.FullName AS FolderPath, fo.FolderId FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN v_DocFolderFile l ON l.FileMasterId = f.FileMasterId JOIN Folder fo ON fo.FolderId = l.FolderId
   WHERE f.FileName = p_FileName  ORDER BY fo.FullName;
END$$

CREATE OR REPLACE PROCEDURE GetLatestDuplicateFilePaths(IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite, fo.FullName AS FolderPath, fo.FolderId FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN v_DocFolderFile l ON l.FileMasterId = f.FileMasterId JOIN Folder fo ON fo.FolderId = l.FolderId
   WHERE f.FileName IN (SELECT d.FileName FROM v_DocLatestFile d GROUP BY d.FileName HAVING COUNT(*) > 1)  ORDER BY f.FileName, fo.FullName;
END$$

-- file row + folder row
CREATE OR REPLACE PROCEDURE GetFilePathsByLabelId(IN p_LabelId BIGINT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT f.*, s.Server AS OnSite, fo.* FROM LabelFile lf JOIN v_DocFile f ON f.FileIterationId = lf.FileIterationId
    JOIN v_DocFolder fo ON fo.FolderId = lf.FolderId
    LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
   WHERE lf.LabelId = p_LabelId ORDER BY fo.FullName, f.FileName;
END$$

CREATE OR REPLACE PROCEDURE GetLatestChildFilesByMasterID(IN p_FileMasterId BIGINT, IN p_SiteName VARCHAR(255))
BEGIN
  SELECT DISTINCT f.*, s.Server AS OnSite FROM Master m JOIN FileAssociation a ON a.FromId = m.TipIterationId
    JOIN Iteration ci ON ci.IterationId = a.ToId JOIN v_DocLatestFile f ON f.FileMasterId = ci.MasterId
    LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
   WHERE m.MasterId = p_FileMasterId;
END$$

-- ---------------------------------------------------------------- check-in, check-out, lock

-- RS0 status: 0 checked out (RS1 the new working version), 1 folder missing, 3 the file is locked
CREATE OR REPLACE PROCEDURE CheckoutFile(IN p_FolderId BIGINT, IN p_FileMasterId BIGINT, IN p_LocalSpec VARCHAR(2000), IN p_MachineName VARCHAR(255),
  IN p_FileName VARCHAR(255), IN p_ModDate DATETIME, IN p_Checksum INT, IN p_FileSize BIGINT, IN p_NextIterationNumber INT,
  IN p_Comment TEXT, IN p_CreateUserId BIGINT, IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  DECLARE v_iter BIGINT;
  DECLARE v_prev BIGINT;
  SET v_prev = (SELECT TipIterationId FROM Master WHERE MasterId = p_FileMasterId);
  IF NOT EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_FolderId) OR v_prev IS NULL THEN SET v_ret = 1;
  ELSEIF EXISTS (SELECT 1 FROM FileMaster WHERE FileMasterId = p_FileMasterId AND CheckedOut = 1) THEN SET v_ret = 2;
  ELSEIF EXISTS (SELECT 1 FROM FileMaster WHERE FileMasterId = p_FileMasterId AND Locked = 1) THEN SET v_ret = 3;
  END IF;
  SELECT v_ret;
  IF v_ret = 0 THEN
    CALL Doc_NewEntity(10, p_CreateUserId, UTC_TIMESTAMP(), 1, v_iter);
    INSERT INTO Iteration (IterationId, MasterId, IterationNumber, Comment) VALUES (v_iter, p_FileMasterId, p_NextIterationNumber, p_Comment);
    INSERT INTO FileIteration (FileIterationId, FileName, CheckinDate, ModDate, Checksum, FileSize, BomXml)
      SELECT v_iter, p_FileName, NULL, p_ModDate, p_Checksum, p_FileSize, BomXml FROM FileIteration WHERE FileIterationId = v_prev;
    UPDATE Master SET TipIterationId = v_iter WHERE MasterId = p_FileMasterId;
    UPDATE FileMaster SET CheckedOut = 1, CheckoutFolderId = p_FolderId, CheckoutLocalSpec = p_LocalSpec, CheckoutMachine = p_MachineName,
      CheckoutUserId = p_CreateUserId WHERE FileMasterId = p_FileMasterId;
    INSERT IGNORE INTO IterSite (Server, IterationId, Checksum) SELECT Server, v_iter, Checksum FROM IterSite WHERE IterationId = v_prev;
    SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
     WHERE f.FileIterationId = v_iter;
  END IF;
END$$

-- RS0 status: 0 checked in (RS1 the version), 1 no such working version, 2 locked,
-- 3 another file of the new name is in one of its folders, 4 renamed where unique file names are required and
-- another file has the new name
CREATE OR REPLACE PROCEDURE CheckinFile(IN p_FileMasterId BIGINT, IN p_FileIterationId BIGINT, IN p_CheckinDate DATETIME, IN p_Comment TEXT,
  IN p_Checksum INT, IN p_FileSize BIGINT, IN p_NewFileName VARCHAR(255), IN p_FileClassification BIGINT, IN p_Hidden TINYINT(1),
  IN p_BomXml LONGTEXT, IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  IF NOT EXISTS (SELECT 1 FROM Master m JOIN FileMaster fm ON fm.FileMasterId = m.MasterId
                  WHERE m.MasterId = p_FileMasterId AND m.TipIterationId = p_FileIterationId AND fm.CheckedOut = 1) THEN SET v_ret = 1;
  ELSEIF EXISTS (SELECT 1 FROM FileMaster WHERE FileMasterId = p_FileMasterId AND Locked = 1) THEN SET v_ret = 2;
  ELSEIF EXISTS (SELECT 1 FROM v_DocFolderFile l JOIN v_DocFolderFile ol ON ol.FolderId = l.FolderId AND ol.FileMasterId <> l.FileMasterId
                   JOIN v_DocLatestFile o ON o.FileMasterId = ol.FileMasterId
                  WHERE l.FileMasterId = p_FileMasterId AND o.FileName = p_NewFileName) THEN SET v_ret = 3;
  ELSEIF p_NewFileName <> (SELECT FileName FROM FileIteration WHERE FileIterationId = p_FileIterationId)
         AND Doc_NameTaken(p_NewFileName, p_FileMasterId) THEN SET v_ret = 4;
  END IF;
  SELECT v_ret;
  IF v_ret = 0 THEN
    UPDATE FileIteration SET CheckinDate = UTC_TIMESTAMP(), ModDate = p_CheckinDate, Checksum = p_Checksum, FileSize = p_FileSize,
      FileName = p_NewFileName, BomXml = NULLIF(p_BomXml, '') WHERE FileIterationId = p_FileIterationId;
    UPDATE Iteration SET Comment = p_Comment WHERE IterationId = p_FileIterationId;
    UPDATE Master SET TipCommittedIterationId = p_FileIterationId WHERE MasterId = p_FileMasterId;
    UPDATE FileMaster SET CheckedOut = 0, CheckoutFolderId = NULL, CheckoutLocalSpec = NULL, CheckoutMachine = NULL, CheckoutUserId = NULL,
      FileClassification = COALESCE(p_FileClassification, FileClassification), Hidden = COALESCE(p_Hidden, Hidden)
     WHERE FileMasterId = p_FileMasterId;
    DELETE FROM IterSite WHERE IterationId = p_FileIterationId;
    IF p_SiteName IS NOT NULL THEN
      INSERT INTO IterSite (Server, IterationId, Checksum) VALUES (p_SiteName, p_FileIterationId, p_Checksum);
    END IF;
    SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName
     WHERE f.FileIterationId = p_FileIterationId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE UndoCheckoutFile(IN p_FileMasterId BIGINT, IN p_FileIterationId BIGINT)
BEGIN
  DECLARE v_prev BIGINT;
  IF EXISTS (SELECT 1 FROM Master WHERE MasterId = p_FileMasterId AND TipIterationId = p_FileIterationId AND TipCommittedIterationId <> p_FileIterationId) THEN
    SET v_prev = (SELECT TipCommittedIterationId FROM Master WHERE MasterId = p_FileMasterId);
    UPDATE Master SET TipIterationId = v_prev WHERE MasterId = p_FileMasterId;
    CALL Doc_DeleteIteration(p_FileIterationId);
  END IF;
  UPDATE FileMaster SET CheckedOut = 0, CheckoutFolderId = NULL, CheckoutLocalSpec = NULL, CheckoutMachine = NULL, CheckoutUserId = NULL
   WHERE FileMasterId = p_FileMasterId;
END$$

-- RS0 status: 0 (RS1 the latest version), 1 no such file
CREATE OR REPLACE PROCEDURE SetFileLock(IN p_FileMasterId BIGINT, IN p_Locked TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  IF NOT EXISTS (SELECT 1 FROM FileMaster WHERE FileMasterId = p_FileMasterId) THEN SET v_ret = 1; END IF;
  SELECT v_ret;
  IF v_ret = 0 THEN
    UPDATE FileMaster SET Locked = p_Locked WHERE FileMasterId = p_FileMasterId;
    SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName WHERE f.FileMasterId = p_FileMasterId;
  END IF;
END$$

-- rows (code, name): 1 checked out
CREATE OR REPLACE PROCEDURE GetFileLockRestrictions(IN p_FileMasterId BIGINT)
BEGIN
  SELECT CAST(1 AS INT) AS Code, f.FileName FROM v_DocLatestFile f WHERE f.FileMasterId = p_FileMasterId AND f.CheckedOut = 1;
END$$

-- ---------------------------------------------------------------- associations and BOM

-- RS0: 0 added, 1 a version is missing
CREATE OR REPLACE PROCEDURE AddFileAssociation(IN p_CreateDate DATETIME, IN p_CreateUserId BIGINT, IN p_ParentFileIterationId BIGINT,
  IN p_ChildFileIterationId BIGINT, IN p_IsDependency TINYINT(1), IN p_Source VARCHAR(2000))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  IF NOT EXISTS (SELECT 1 FROM FileIteration WHERE FileIterationId = p_ChildFileIterationId)
     OR NOT EXISTS (SELECT 1 FROM FileIteration WHERE FileIterationId = p_ParentFileIterationId) THEN SET v_ret = 1;
  ELSE
    INSERT INTO FileAssociation (FromId, ToId, IsDependency, Source, CreateDate, CreateUserId)
      VALUES (p_ParentFileIterationId, p_ChildFileIterationId, p_IsDependency, p_Source, COALESCE(p_CreateDate, UTC_TIMESTAMP()), p_CreateUserId);
  END IF;
  SELECT v_ret;
END$$

CREATE OR REPLACE PROCEDURE DeleteFileAssociations(IN p_FileIterationId BIGINT)
BEGIN
  DELETE FROM FileAssociation WHERE FromId = p_FileIterationId;
END$$

CREATE OR REPLACE PROCEDURE CopyFileAssociations(IN p_SrcFileIterationId BIGINT, IN p_DstFileIterationId BIGINT, IN p_CreateUserId BIGINT, IN p_CreateDate DATETIME)
BEGIN
  INSERT INTO FileAssociation (FromId, ToId, IsDependency, Source, CreateDate, CreateUserId)
    SELECT p_DstFileIterationId, ToId, IsDependency, Source, COALESCE(p_CreateDate, UTC_TIMESTAMP()), p_CreateUserId
      FROM FileAssociation WHERE FromId = p_SrcFileIterationId;
END$$

CREATE OR REPLACE PROCEDURE GetFileAssociationsByParent(IN p_FileIterationId BIGINT)
BEGIN
  SELECT a.FileAssociationId, a.CreateDate, a.CreateUserId, u.UserGroupName, a.FromId, a.ToId, CAST(1 AS INT) = 1 AS Active, a.IsDependency = 0 AS LatestOnly, a.Source FROM FileAssociation a LEFT JOIN v_User u ON u.UserGroupID = a.CreateUserId WHERE a.FromId = p_FileIterationId AND a.IsDependency = 1 ORDER BY a.FileAssociationId;
  SELECT a.FileAssociationId, a.CreateDate, a.CreateUserId, u.UserGroupName, a.FromId, a.ToId, CAST(1 AS INT) = 1 AS Active, a.IsDependency = 0 AS LatestOnly, a.Source FROM FileAssociation a LEFT JOIN v_User u ON u.UserGroupID = a.CreateUserId WHERE a.FromId = p_FileIterationId AND a.IsDependency = 0 ORDER BY a.FileAssociationId;
END$$

-- rows (code, id, name, info): 1 the child uses the parent (a cycle), 3 the child version is locked
CREATE OR REPLACE PROCEDURE GetFileAssociationRestrictions(IN p_ParentId BIGINT, IN p_ChildId BIGINT)
BEGIN
  CALL Doc_StartAssociations();
  CALL Doc_CollectAssociations(0, p_ChildId, 0, 1, 1, 1);
  SELECT CAST(1 AS INT) AS Code, fi.FileIterationId, fi.FileName, 'circular' AS Info FROM FileIteration fi
   WHERE fi.FileIterationId = p_ChildId AND (p_ChildId = p_ParentId OR EXISTS (SELECT 1 FROM tmp_DocAssocFile t WHERE t.FileIterationId = p_ParentId))
  UNION ALL
  SELECT CAST(3 AS INT), fi.FileIterationId, fi.FileName, 'locked' FROM FileIteration fi JOIN Iteration i ON i.IterationId = fi.FileIterationId
    JOIN FileMaster fm ON fm.FileMasterId = i.MasterId WHERE fi.FileIterationId = p_ChildId AND fm.Locked = 1;
END$$

CREATE OR REPLACE PROCEDURE GetFileAssociations(IN p_FileId BIGINT, IN p_Parents TINYINT(1), IN p_Children TINYINT(1), IN p_Recurse TINYINT(1),
  IN p_IncludeHidden TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_StartAssociations();
  CALL Doc_CollectAssociations(0, p_FileId, p_Parents, p_Children, p_Recurse, p_IncludeHidden);
  SELECT f.*, s.Server AS OnSite FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN tmp_DocAssocFile t ON t.FileIterationId = f.FileIterationId;
  SELECT a.FileAssociationId, a.CreateDate, a.CreateUserId, u.UserGroupName, a.FromId, a.ToId, CAST(1 AS INT) = 1 AS Active, a.IsDependency = 0 AS LatestOnly, a.Source FROM FileAssociation a LEFT JOIN v_User u ON u.UserGroupID = a.CreateUserId JOIN tmp_DocAssoc t ON t.FileAssociationId = a.FileAssociationId WHERE a.IsDependency = 1 ORDER BY a.FileAssociationId;
  SELECT a.FileAssociationId, a.CreateDate, a.CreateUserId, u.UserGroupName, a.FromId, a.ToId, CAST(1 AS INT) = 1 AS Active, a.IsDependency = 0 AS LatestOnly, a.Source FROM FileAssociation a LEFT JOIN v_User u ON u.UserGroupID = a.CreateUserId JOIN tmp_DocAssoc t ON t.FileAssociationId = a.FileAssociationId WHERE a.IsDependency = 0 ORDER BY a.FileAssociationId;
END$$

CREATE OR REPLACE PROCEDURE GetLatestFileAssociations(IN p_FileMasterId BIGINT, IN p_Parents TINYINT(1), IN p_Children TINYINT(1), IN p_Recurse TINYINT(1),
  IN p_IncludeHidden TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_tip BIGINT;
  SET v_tip = (SELECT TipIterationId FROM Master WHERE MasterId = p_FileMasterId);
  CALL GetFileAssociations(v_tip, p_Parents, p_Children, p_Recurse, p_IncludeHidden, p_SiteName);
END$$

CREATE OR REPLACE PROCEDURE GetFilesAssociations(IN p_Xml LONGTEXT, IN p_Parents TINYINT(1), IN p_Children TINYINT(1), IN p_Recurse TINYINT(1),
  IN p_IncludeHidden TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_i INT DEFAULT 0;
  DECLARE v_n INT;
  DECLARE v_id BIGINT;
  DECLARE v_idx BIGINT;
  CALL Doc_XmlRows(p_Xml, 'Id', 'Id', 'Idx', NULL, NULL);
  IF EXISTS (SELECT 1 FROM tmp_DocXml x WHERE NOT EXISTS (SELECT 1 FROM FileIteration fi WHERE fi.FileIterationId = x.Id1)) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'FILE_COUNT_MISMATCH';
  END IF;
  CALL Doc_StartAssociations();
  SELECT COUNT(*) INTO v_n FROM tmp_DocXml;
  WHILE v_i < v_n DO
    SELECT Id1, Id2 INTO v_id, v_idx FROM tmp_DocXml WHERE Idx = v_i;
    CALL Doc_CollectAssociations(v_idx, v_id, p_Parents, p_Children, p_Recurse, p_IncludeHidden);
    SET v_i = v_i + 1;
  END WHILE;
  SELECT t.GroupIdx, f.*, s.Server AS OnSite FROM tmp_DocAssocFile t JOIN v_DocFile f ON f.FileIterationId = t.FileIterationId
    LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName ORDER BY t.GroupIdx;
  SELECT t.GroupIdx, a.FileAssociationId, a.CreateDate, a.CreateUserId, u.UserGroupName, a.FromId, a.ToId, CAST(1 AS INT) = 1 AS Active, a.IsDependency = 0 AS LatestOnly, a.Source FROM tmp_DocAssoc t JOIN FileAssociation a ON a.FileAssociationId = t.FileAssociationId
    LEFT JOIN v_User u ON u.UserGroupID = a.CreateUserId WHERE a.IsDependency = 1 ORDER BY t.GroupIdx, a.FileAssociationId;
  SELECT t.GroupIdx, a.FileAssociationId, a.CreateDate, a.CreateUserId, u.UserGroupName, a.FromId, a.ToId, CAST(1 AS INT) = 1 AS Active, a.IsDependency = 0 AS LatestOnly, a.Source FROM tmp_DocAssoc t JOIN FileAssociation a ON a.FileAssociationId = t.FileAssociationId
    LEFT JOIN v_User u ON u.UserGroupID = a.CreateUserId WHERE a.IsDependency = 0 ORDER BY t.GroupIdx, a.FileAssociationId;
END$$

-- file row + folder path + folder id of each associated file
CREATE OR REPLACE PROCEDURE GetAssociatedFilePathsById(IN p_FileId BIGINT, IN p_Parents TINYINT(1), IN p_Children TINYINT(1), IN p_Recurse TINYINT(1),
  IN p_IncludeHidden TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_StartAssociations();
  CALL Doc_CollectAssociations(0, p_FileId, p_Parents, p_Children, p_Recurse, p_IncludeHidden);
  SELECT f.*, s.Server AS OnSite, fo.FullName AS FolderPath, fo.FolderId FROM v_DocFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName JOIN tmp_DocAssocFile t ON t.FileIterationId = f.FileIterationId
    JOIN v_DocFolderFile l ON l.FileMasterId = f.FileMasterId JOIN Folder fo ON fo.FolderId = l.FolderId
   WHERE f.FileIterationId <> p_FileId  ORDER BY fo.FullName, f.FileName;
END$$

CREATE OR REPLACE PROCEDURE GetLatestAssociatedFilePathsByMasterId(IN p_FileMasterId BIGINT, IN p_Parents TINYINT(1), IN p_Children TINYINT(1),
  IN p_Recurse TINYINT(1), IN p_IncludeHidden TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_tip BIGINT;
  SET v_tip = (SELECT TipIterationId FROM Master WHERE MasterId = p_FileMasterId);
  CALL GetAssociatedFilePathsById(v_tip, p_Parents, p_Children, p_Recurse, p_IncludeHidden, p_SiteName);
END$$

-- RS0 the BOM document of the version; the BOM is kept as its document, so the table result sets stay empty
CREATE OR REPLACE PROCEDURE GetBomById(IN p_FileIterationId BIGINT)
BEGIN
  SELECT BomXml FROM FileIteration WHERE FileIterationId = p_FileIterationId AND BomXml IS NOT NULL;
END$$

CREATE OR REPLACE PROCEDURE ParseBomToTables(IN p_FileIterationId BIGINT, IN p_UserId BIGINT, IN p_FileCreateDate DATETIME, IN p_BomXml LONGTEXT)
BEGIN
  UPDATE FileIteration SET BomXml = NULLIF(p_BomXml, '') WHERE FileIterationId = p_FileIterationId;
END$$

-- RS0 a row when a child of the version has a newer version than the one used; RS1 the children that have a BOM
-- (version, BOM document), to look at next
CREATE OR REPLACE PROCEDURE ValidateBOMByFileId(IN p_FileIterationId BIGINT, IN p_BomXml LONGTEXT)
BEGIN
  SELECT CAST(1 AS INT) AS Stale FROM FileAssociation a JOIN Iteration ci ON ci.IterationId = a.ToId
    JOIN Master cm ON cm.MasterId = ci.MasterId
   WHERE a.FromId = p_FileIterationId AND a.IsDependency = 1 AND cm.TipCommittedIterationId <> ci.IterationId LIMIT 1;
  SELECT a.ToId, cfi.BomXml FROM FileAssociation a JOIN FileIteration cfi ON cfi.FileIterationId = a.ToId
   WHERE a.FromId = p_FileIterationId AND a.IsDependency = 1 AND cfi.BomXml IS NOT NULL;
END$$

-- from the BOM document of version p_FileId, for its component of unique id p_UniqueId (hyphens, braces and case
-- aside): RS0 the properties it has values of (property id, set, id in the set, name, display name, type),
-- RS1 the values (attribute id, component id, property id, value)
CREATE OR REPLACE PROCEDURE GetUpdatedComponentProperties(IN p_FileId BIGINT, IN p_UniqueId VARCHAR(255))
BEGIN
  DECLARE v_bom LONGTEXT;
  DECLARE v_comp BIGINT;
  DECLARE v_n INT;
  DECLARE v_i INT DEFAULT 1;
  DECLARE v_p VARCHAR(200);
  SET v_bom = (SELECT BomXml FROM FileIteration WHERE FileIterationId = p_FileId);
  DROP TEMPORARY TABLE IF EXISTS tmp_DocBomProp;
  CREATE TEMPORARY TABLE tmp_DocBomProp (Id BIGINT NULL, PropSetId VARCHAR(255) NULL, PropId VARCHAR(255) NULL, Name VARCHAR(255) NULL,
    DisplayName VARCHAR(255) NULL, Type VARCHAR(16) NULL);
  SET v_n = CAST(ExtractValue(COALESCE(v_bom, ''), 'count(//Property)') AS SIGNED);
  WHILE v_i <= v_n DO
    SET v_p = CONCAT('//Property[', v_i, ']');
    INSERT INTO tmp_DocBomProp VALUES (CAST(ExtractValue(v_bom, CONCAT(v_p, '/@PropertyId')) AS SIGNED), ExtractValue(v_bom, CONCAT(v_p, '/@PropSetId')),
      ExtractValue(v_bom, CONCAT(v_p, '/@PropId')), ExtractValue(v_bom, CONCAT(v_p, '/@Name')), ExtractValue(v_bom, CONCAT(v_p, '/@DisplayName')),
      COALESCE(NULLIF(ExtractValue(v_bom, CONCAT(v_p, '/@Type')), ''), 'text'));
    SET v_i = v_i + 1;
  END WHILE;
  CALL Doc_XmlRows(v_bom, 'Component', 'CompId', NULL, NULL, 'UniqueId');
  SET v_comp = (SELECT Id1 FROM tmp_DocXml WHERE REPLACE(REPLACE(REPLACE(LOWER(Txt), '-', ''), '{', ''), '}', '')
                                                = REPLACE(REPLACE(REPLACE(LOWER(p_UniqueId), '-', ''), '{', ''), '}', '') LIMIT 1);
  CALL Doc_XmlRows(v_bom, 'ComponentAttribute', 'ComponentAttributeId', 'CompId', 'PropertyId', 'Value');
  DELETE FROM tmp_DocXml WHERE NOT (Id2 <=> v_comp);
  SELECT p.Id, p.PropSetId, p.PropId, p.Name, p.DisplayName, CONCAT(UPPER(LEFT(p.Type, 1)), LOWER(SUBSTRING(p.Type, 2))) AS Type
    FROM tmp_DocBomProp p WHERE p.Id IN (SELECT Id3 FROM tmp_DocXml);
  SELECT Id1, Id2, Id3, Txt FROM tmp_DocXml;
END$$

-- ---------------------------------------------------------------- purge

-- purge candidates of the given masters: checked-in versions other than the latest, not the newest
-- p_KeepCount, at least p_MinAge days old
CREATE OR REPLACE PROCEDURE Doc_PurgeCandidates(IN p_Xml LONGTEXT, IN p_ByMaster TINYINT(1), IN p_KeepCount INT, IN p_MinAge INT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_DocPurge;
  CREATE TEMPORARY TABLE tmp_DocPurge (IterationId BIGINT NOT NULL PRIMARY KEY, MasterId BIGINT NOT NULL);
  CALL Doc_XmlRows(p_Xml, 'ENTITY', 'EntityID', NULL, NULL, NULL);
  IF p_ByMaster THEN
    INSERT IGNORE INTO tmp_DocPurge
      SELECT r.IterationId, r.MasterId FROM (
        SELECT i.IterationId, i.MasterId, e.CreateDate,
               ROW_NUMBER() OVER (PARTITION BY i.MasterId ORDER BY i.IterationNumber DESC) AS Rn
          FROM Iteration i JOIN tmp_DocXml x ON x.Id1 = i.MasterId JOIN Entity e ON e.EntityId = i.IterationId
          JOIN FileIteration fi ON fi.FileIterationId = i.IterationId WHERE fi.CheckinDate IS NOT NULL) r
       JOIN Master m ON m.MasterId = r.MasterId
      WHERE r.IterationId <> m.TipIterationId AND r.IterationId <> m.TipCommittedIterationId
        AND r.Rn > GREATEST(COALESCE(p_KeepCount, 0), 1) AND r.CreateDate <= UTC_TIMESTAMP() - INTERVAL COALESCE(p_MinAge, 0) DAY;
  ELSE
    INSERT IGNORE INTO tmp_DocPurge
      SELECT i.IterationId, i.MasterId FROM Iteration i JOIN tmp_DocXml x ON x.Id1 = i.IterationId JOIN Master m ON m.MasterId = i.MasterId
       WHERE i.IterationId <> m.TipIterationId AND i.IterationId <> m.TipCommittedIterationId;
  END IF;
END$$

-- rows (code, parent version, child version, code, child name, parent name): 1 a kept version uses it,
-- 2 it is in a label
CREATE OR REPLACE PROCEDURE Doc_PurgeRestrictions()
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_DocPurgeRestr;
  CREATE TEMPORARY TABLE tmp_DocPurgeRestr (Code INT NOT NULL, ParentId BIGINT NOT NULL, ChildId BIGINT NOT NULL, Code2 INT NOT NULL,
    ChildName VARCHAR(255) NULL, ParentName VARCHAR(255) NULL);
  INSERT INTO tmp_DocPurgeRestr
    SELECT 1, a.FromId, a.ToId, 1, cf.FileName, pf.FileName FROM tmp_DocPurge p JOIN FileAssociation a ON a.ToId = p.IterationId
      JOIN FileIteration cf ON cf.FileIterationId = a.ToId JOIN FileIteration pf ON pf.FileIterationId = a.FromId;
  DELETE r FROM tmp_DocPurgeRestr r JOIN tmp_DocPurge p ON p.IterationId = r.ParentId;
  INSERT INTO tmp_DocPurgeRestr
    SELECT DISTINCT 2, p.IterationId, p.IterationId, 2, cf.FileName, cf.FileName FROM tmp_DocPurge p JOIN LabelFile lf ON lf.FileIterationId = p.IterationId
      JOIN FileIteration cf ON cf.FileIterationId = p.IterationId;
END$$

CREATE OR REPLACE PROCEDURE GetFilePurgeRestrictionsByMasterIds(IN p_Xml LONGTEXT, IN p_KeepCount INT, IN p_MinAge INT, IN p_Comment TEXT)
BEGIN
  CALL Doc_PurgeCandidates(p_Xml, 1, p_KeepCount, p_MinAge);
  CALL Doc_PurgeRestrictions();
  SELECT * FROM tmp_DocPurgeRestr;
END$$

CREATE OR REPLACE PROCEDURE GetFilePurgeRestrictionsByIterationIds(IN p_Xml LONGTEXT)
BEGIN
  CALL Doc_PurgeCandidates(p_Xml, 0, 0, 0);
  CALL Doc_PurgeRestrictions();
  SELECT * FROM tmp_DocPurgeRestr;
END$$

CREATE OR REPLACE PROCEDURE GetFilePurgeRestrictions(IN p_Xml LONGTEXT)
BEGIN
  CALL GetFilePurgeRestrictionsByIterationIds(p_Xml);
END$$

-- rows (1 purged, the purged version's row) per version purged
CREATE OR REPLACE PROCEDURE Doc_Purge(IN p_IncludeUnpurgeable TINYINT(1), IN p_Unconditional TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  DECLARE v_id BIGINT;
  DECLARE v_done INT DEFAULT 0;
  DECLARE cur CURSOR FOR SELECT IterationId FROM tmp_DocPurge;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_done = 1;
  CALL Doc_PurgeRestrictions();
  IF NOT p_Unconditional THEN
    DELETE p FROM tmp_DocPurge p JOIN tmp_DocPurgeRestr r ON r.ChildId = p.IterationId;
  END IF;
  SELECT CAST(1 AS INT), f.*, s.Server AS OnSite FROM tmp_DocPurge p JOIN v_DocFile f ON f.FileIterationId = p.IterationId
    LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName;
  OPEN cur;
  l: LOOP
    FETCH cur INTO v_id;
    IF v_done THEN LEAVE l; END IF;
    CALL Doc_DeleteIteration(v_id);
  END LOOP;
  CLOSE cur;
END$$

CREATE OR REPLACE PROCEDURE PurgeFilesByMasterIds(IN p_Xml LONGTEXT, IN p_KeepCount INT, IN p_MinAge INT, IN p_IncludeUnpurgeable TINYINT(1),
  IN p_Unconditional TINYINT(1), IN p_Comment TEXT, IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_PurgeCandidates(p_Xml, 1, p_KeepCount, p_MinAge);
  CALL Doc_Purge(p_IncludeUnpurgeable, p_Unconditional, p_SiteName);
END$$

CREATE OR REPLACE PROCEDURE PurgeFilesByIterationIds(IN p_Xml LONGTEXT, IN p_IncludeUnpurgeable TINYINT(1), IN p_Unconditional TINYINT(1), IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_PurgeCandidates(p_Xml, 0, 0, 0);
  CALL Doc_Purge(p_IncludeUnpurgeable, p_Unconditional, p_SiteName);
END$$

-- ---------------------------------------------------------------- file status

CREATE OR REPLACE PROCEDURE SetDesignTrackStatusOption(IN p_Status VARCHAR(4000))
BEGIN
  INSERT INTO KnowledgeOption (OptionName, OptionValue) VALUES ('DesignService.TrackStatus', p_Status)
    ON DUPLICATE KEY UPDATE OptionValue = p_Status;
END$$

CREATE OR REPLACE PROCEDURE SetFileStatusByMasterId(IN p_FileMasterId BIGINT, IN p_FileStatus INT, IN p_SiteName VARCHAR(255))
BEGIN
  UPDATE FileMaster SET FileStatus = p_FileStatus WHERE FileMasterId = p_FileMasterId;
  SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName WHERE f.FileMasterId = p_FileMasterId;
END$$

CREATE OR REPLACE PROCEDURE CalculateFileStatusByMasterId(IN p_FileMasterId BIGINT, IN p_SiteName VARCHAR(255))
BEGIN
  CALL Doc_CalculateStatus(p_FileMasterId);
  SELECT f.*, s.Server AS OnSite FROM v_DocLatestFile f LEFT JOIN IterSite s ON s.IterationId = f.FileIterationId AND s.Server = p_SiteName WHERE f.FileMasterId = p_FileMasterId;
END$$

CREATE OR REPLACE PROCEDURE CalculateFileStatusForAllFiles()
BEGIN
  DECLARE v_id BIGINT;
  DECLARE v_done INT DEFAULT 0;
  DECLARE cur CURSOR FOR SELECT FileMasterId FROM FileMaster ORDER BY FileMasterId;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_done = 1;
  OPEN cur;
  l: LOOP
    FETCH cur INTO v_id;
    IF v_done THEN LEAVE l; END IF;
    CALL Doc_CalculateStatus(v_id);
  END LOOP;
  CLOSE cur;
END$$

-- masters ordered children first, so a parent's status follows its children's
CREATE OR REPLACE PROCEDURE GetFileStatusUpdateOrder(IN p_Xml LONGTEXT)
BEGIN
  CALL Doc_XmlRows(p_Xml, 'ENTITY', 'EntityID', NULL, NULL, NULL);
  SELECT x.Id1 FROM tmp_DocXml x
   ORDER BY (SELECT COUNT(*) FROM Master m JOIN FileAssociation a ON a.FromId = m.TipIterationId WHERE m.MasterId = x.Id1), x.Idx;
END$$

-- restriction rows (code, master, name): 13 tracking is off, 14 setting up to date while a child is not
CREATE OR REPLACE PROCEDURE GetSetFileStatusRestrictionsByMasterIds(IN p_Xml LONGTEXT, IN p_FileStatus INT)
BEGIN
  DECLARE v_track VARCHAR(4000);
  CALL Doc_XmlRows(p_Xml, 'Id', 'Id', 'Idx', NULL, NULL);
  SET v_track = (SELECT OptionValue FROM KnowledgeOption WHERE OptionName = 'DesignService.TrackStatus');
  IF LOWER(COALESCE(v_track, 'false')) <> 'true' THEN
    SELECT CAST(13 AS INT) AS Code, x.Id1 AS MasterId, COALESCE(f.FileName, '') AS Param FROM tmp_DocXml x LEFT JOIN v_DocLatestFile f ON f.FileMasterId = x.Id1;
  ELSE
    SELECT DISTINCT CAST(14 AS INT) AS Code, x.Id1 AS MasterId, f.FileName AS Param FROM tmp_DocXml x
      JOIN v_DocLatestFile f ON f.FileMasterId = x.Id1
      JOIN FileAssociation a ON a.FromId = f.FileIterationId AND a.IsDependency = 1
      JOIN Iteration ci ON ci.IterationId = a.ToId JOIN FileMaster cfm ON cfm.FileMasterId = ci.MasterId
     WHERE p_FileStatus = 2 AND cfm.FileStatus <> 2;
  END IF;
END$$

-- ---------------------------------------------------------------- statistics

CREATE OR REPLACE PROCEDURE GetTotalNumberOfFiles()
BEGIN
  DECLARE v_n BIGINT;
  SELECT COUNT(*) INTO v_n FROM FileIteration;
  SELECT v_n;
END$$

CREATE OR REPLACE PROCEDURE GetAvgNumberOfFilesPerMaster()
BEGIN
  DECLARE v_avg DOUBLE;
  SELECT COALESCE(AVG(c), 0) INTO v_avg FROM (SELECT COUNT(*) AS c FROM Iteration i JOIN FileMaster fm ON fm.FileMasterId = i.MasterId GROUP BY i.MasterId) t;
  SELECT v_avg;
END$$

CREATE OR REPLACE PROCEDURE GetMaxNumberOfFilesPerMaster()
BEGIN
  DECLARE v_max INT;
  SELECT COALESCE(MAX(c), 0) INTO v_max FROM (SELECT COUNT(*) AS c FROM Iteration i JOIN FileMaster fm ON fm.FileMasterId = i.MasterId GROUP BY i.MasterId) t;
  SELECT v_max;
END$$

CREATE OR REPLACE PROCEDURE GetTotalSizeOfAllFiles()
BEGIN
  DECLARE v_n BIGINT;
  SELECT COALESCE(SUM(FileSize), 0) INTO v_n FROM FileIteration;
  SELECT v_n;
END$$

-- ---------------------------------------------------------------- other sites

CREATE OR REPLACE PROCEDURE GetFilesNotOnSite(IN p_Server VARCHAR(255))
BEGIN
  SELECT fi.FileIterationId FROM FileIteration fi
   WHERE fi.CheckinDate IS NOT NULL AND NOT EXISTS (SELECT 1 FROM IterSite s WHERE s.IterationId = fi.FileIterationId AND s.Server = p_Server);
END$$

CREATE OR REPLACE PROCEDURE SummarizeFilesNotOnSite(IN p_Server VARCHAR(255))
BEGIN
  DECLARE v_n INT;
  DECLARE v_size BIGINT;
  SELECT COUNT(*), COALESCE(SUM(fi.FileSize), 0) INTO v_n, v_size FROM FileIteration fi
   WHERE fi.CheckinDate IS NOT NULL AND NOT EXISTS (SELECT 1 FROM IterSite s WHERE s.IterationId = fi.FileIterationId AND s.Server = p_Server);
  SELECT v_n, v_size;
END$$

CREATE OR REPLACE PROCEDURE MarkFileOnSite(IN p_Server VARCHAR(255), IN p_IterationId BIGINT, IN p_Checksum INT)
BEGIN
  INSERT INTO IterSite (Server, IterationId, Checksum) VALUES (p_Server, p_IterationId, p_Checksum)
    ON DUPLICATE KEY UPDATE Checksum = p_Checksum;
END$$

-- ---------------------------------------------------------------- units of measure, BOM structures

CREATE OR REPLACE PROCEDURE CreateUnitOfMeasure(IN p_UnitName VARCHAR(255), IN p_Abbreviation VARCHAR(255), IN p_Conversion DOUBLE,
  IN p_BaseUofMID BIGINT, IN p_SystemUofM TINYINT(1))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO UnitOfMeasure (UnitName, Abbreviation, Conversion, BaseUofMID, SystemUofM) VALUES (p_UnitName, p_Abbreviation, p_Conversion, COALESCE(p_BaseUofMID, 0), p_SystemUofM);
  SET v_id = LAST_INSERT_ID();
  SELECT UofMID, UnitName, Abbreviation, Conversion, BaseUofMID, SystemUofM FROM UnitOfMeasure WHERE UofMID = v_id;
END$$

-- rows: ids of units not updated (a system unit, or one that is missing)
CREATE OR REPLACE PROCEDURE EditUnitOfMeasure(IN p_UofMID BIGINT, IN p_UnitName VARCHAR(255), IN p_Abbreviation VARCHAR(255), IN p_Conversion DOUBLE, IN p_BaseUofMID BIGINT)
BEGIN
  DECLARE v_id INT;
  IF EXISTS (SELECT 1 FROM UnitOfMeasure WHERE UofMID = p_UofMID AND SystemUofM = 0) THEN
    UPDATE UnitOfMeasure SET UnitName = p_UnitName, Abbreviation = p_Abbreviation, Conversion = p_Conversion, BaseUofMID = COALESCE(p_BaseUofMID, 0)
     WHERE UofMID = p_UofMID;
  ELSE
    SET v_id = p_UofMID;
    SELECT v_id;
  END IF;
END$$

-- rows: ids of units not deleted (system units, units others are based on)
CREATE OR REPLACE PROCEDURE DeleteUnitOfMeasure(IN p_UofMID BIGINT)
BEGIN
  DECLARE v_id INT;
  IF EXISTS (SELECT 1 FROM UnitOfMeasure WHERE UofMID = p_UofMID AND SystemUofM = 0)
     AND NOT EXISTS (SELECT 1 FROM UnitOfMeasure WHERE BaseUofMID = p_UofMID) THEN
    DELETE FROM UnitOfMeasure WHERE UofMID = p_UofMID;
  ELSE
    SET v_id = p_UofMID;
    SELECT v_id;
  END IF;
END$$

-- p_Flag: 1 the unit, 2 all units, 3 the unit, 4 the unit, 5 the units based on it
CREATE OR REPLACE PROCEDURE GetUnitOfMeasure(IN p_Flag BIGINT, IN p_UofMID BIGINT)
BEGIN
  SELECT UofMID, UnitName, Abbreviation, Conversion, BaseUofMID, SystemUofM FROM UnitOfMeasure
   WHERE (p_Flag = 2) OR (p_Flag IN (1, 3, 4) AND UofMID = p_UofMID) OR (p_Flag = 5 AND BaseUofMID = p_UofMID)
   ORDER BY UofMID;
END$$

CREATE OR REPLACE PROCEDURE AddBomStructure(IN p_Name VARCHAR(255))
BEGIN
  DECLARE v_id BIGINT;
  INSERT INTO BOMStructure (Name) VALUES (p_Name);
  SET v_id = LAST_INSERT_ID();
  SELECT v_id;
END$$

-- ---------------------------------------------------------------- file naming schemes

-- RS0 status: 0 (RS1 the scheme), 1 bad scheme (empty name, length or number range), 3 the name is taken
CREATE OR REPLACE PROCEDURE AddFileNamingScheme(IN p_Name VARCHAR(255), IN p_Description VARCHAR(4000), IN p_Prefix VARCHAR(255), IN p_Suffix VARCHAR(255),
  IN p_StartNumber BIGINT, IN p_FieldLength INT)
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  DECLARE v_id BIGINT;
  IF COALESCE(TRIM(p_Name), '') = '' OR p_FieldLength < 1 OR p_FieldLength > 18 OR p_StartNumber < 0
     OR LENGTH(CAST(p_StartNumber AS CHAR)) > p_FieldLength THEN SET v_ret = 1;
  ELSEIF EXISTS (SELECT 1 FROM FileNamingScheme WHERE Name = p_Name) THEN SET v_ret = 3;
  END IF;
  SELECT v_ret;
  IF v_ret = 0 THEN
    INSERT INTO FileNamingScheme (Name, Description, Prefix, Suffix, StartNumber, FieldLength, IsDefault, NextNumber)
      VALUES (p_Name, p_Description, p_Prefix, p_Suffix, p_StartNumber, p_FieldLength, NOT EXISTS (SELECT 1 FROM FileNamingScheme), p_StartNumber);
    SET v_id = LAST_INSERT_ID();
    SELECT SchemeId, Name, Description, Prefix, Suffix, StartNumber, FieldLength, IsDefault FROM FileNamingScheme WHERE SchemeId = v_id;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE UpdateFileNamingScheme(IN p_SchemeId BIGINT, IN p_Name VARCHAR(255), IN p_Description VARCHAR(4000), IN p_Prefix VARCHAR(255),
  IN p_Suffix VARCHAR(255), IN p_StartNumber BIGINT, IN p_FieldLength INT, IN p_IsDefault TINYINT(1))
BEGIN
  DECLARE v_ret INT DEFAULT 0;
  IF NOT EXISTS (SELECT 1 FROM FileNamingScheme WHERE SchemeId = p_SchemeId) OR COALESCE(TRIM(p_Name), '') = '' OR p_FieldLength < 1
     OR p_FieldLength > 18 OR p_StartNumber < 0 OR LENGTH(CAST(p_StartNumber AS CHAR)) > p_FieldLength THEN SET v_ret = 1;
  ELSEIF EXISTS (SELECT 1 FROM FileNamingScheme WHERE Name = p_Name AND SchemeId <> p_SchemeId) THEN SET v_ret = 3;
  END IF;
  SELECT v_ret;
  IF v_ret = 0 THEN
    IF p_IsDefault THEN UPDATE FileNamingScheme SET IsDefault = 0 WHERE SchemeId <> p_SchemeId; END IF;
    UPDATE FileNamingScheme SET Name = p_Name, Description = p_Description, Prefix = p_Prefix, Suffix = p_Suffix,
      NextNumber = IF(StartNumber <> p_StartNumber, p_StartNumber, NextNumber), StartNumber = p_StartNumber, FieldLength = p_FieldLength,
      IsDefault = p_IsDefault WHERE SchemeId = p_SchemeId;
    SELECT SchemeId, Name, Description, Prefix, Suffix, StartNumber, FieldLength, IsDefault FROM FileNamingScheme WHERE SchemeId = p_SchemeId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE DeleteFileNamingScheme(IN p_SchemeId BIGINT)
BEGIN
  DELETE FROM FileNamingScheme WHERE SchemeId = p_SchemeId;
END$$

CREATE OR REPLACE PROCEDURE SetDefaultFileNamingScheme(IN p_SchemeId BIGINT)
BEGIN
  UPDATE FileNamingScheme SET IsDefault = (SchemeId = p_SchemeId);
END$$

CREATE OR REPLACE PROCEDURE GetFileNamingSchemes()
BEGIN
  SELECT SchemeId, Name, Description, Prefix, Suffix, StartNumber, FieldLength, IsDefault FROM FileNamingScheme ORDER BY SchemeId;
END$$

CREATE OR REPLACE PROCEDURE GetFileNamingScheme(IN p_SchemeId BIGINT)
BEGIN
  SELECT SchemeId, Name, Description, Prefix, Suffix, StartNumber, FieldLength, IsDefault FROM FileNamingScheme WHERE SchemeId = p_SchemeId;
END$$

-- RS0 the scheme, RS1 the p_Size numbers reserved for it
CREATE OR REPLACE PROCEDURE ReserveFileNamingDescriptions(IN p_SchemeId BIGINT, IN p_Size INT)
BEGIN
  DECLARE v_next BIGINT;
  DECLARE v_max BIGINT;
  SELECT NextNumber, CAST(POW(10, FieldLength) AS SIGNED) - 1 INTO v_next, v_max FROM FileNamingScheme WHERE SchemeId = p_SchemeId FOR UPDATE;
  IF v_next IS NOT NULL AND v_next + p_Size - 1 <= v_max AND p_Size > 0 THEN
    UPDATE FileNamingScheme SET NextNumber = NextNumber + p_Size WHERE SchemeId = p_SchemeId;
    SELECT SchemeId, Name, Description, Prefix, Suffix, StartNumber, FieldLength, IsDefault FROM FileNamingScheme WHERE SchemeId = p_SchemeId;
    WITH RECURSIVE n AS (SELECT v_next AS Num UNION ALL SELECT Num + 1 FROM n WHERE Num < v_next + p_Size - 1) SELECT Num FROM n;
  ELSE
    SELECT SchemeId, Name, Description, Prefix, Suffix, StartNumber, FieldLength, IsDefault FROM FileNamingScheme WHERE SchemeId = p_SchemeId AND 1 = 0;
  END IF;
END$$

-- gives the numbers back when they are the last ones reserved
CREATE OR REPLACE PROCEDURE RollbackFileNamingDescriptions(IN p_SchemeId BIGINT, IN p_MinNum BIGINT, IN p_MaxNum BIGINT)
BEGIN
  UPDATE FileNamingScheme SET NextNumber = p_MinNum WHERE SchemeId = p_SchemeId AND NextNumber = p_MaxNum + 1 AND p_MinNum >= StartNumber;
END$$

-- ---------------------------------------------------------------- labels

CREATE OR REPLACE PROCEDURE GetLabels()
BEGIN
  SELECT l.LabelId, l.LabelName, e.CreateDate, e.CreateUserId, COALESCE(u.UserGroupName, '') AS CreateUserName, l.IsSystem, l.Description, (SELECT COUNT(DISTINCT lf.FileIterationId) FROM LabelFile lf WHERE lf.LabelId = l.LabelId) AS UseCount FROM Label l JOIN Entity e ON e.EntityId = l.LabelId LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId ORDER BY l.LabelName;
END$$

CREATE OR REPLACE PROCEDURE GetLabelById(IN p_LabelId BIGINT)
BEGIN
  SELECT l.LabelId, l.LabelName, e.CreateDate, e.CreateUserId, COALESCE(u.UserGroupName, '') AS CreateUserName, l.IsSystem, l.Description, (SELECT COUNT(DISTINCT lf.FileIterationId) FROM LabelFile lf WHERE lf.LabelId = l.LabelId) AS UseCount FROM Label l JOIN Entity e ON e.EntityId = l.LabelId LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId WHERE l.LabelId = p_LabelId;
END$$

CREATE OR REPLACE PROCEDURE GetLabelByName(IN p_LabelName VARCHAR(255))
BEGIN
  SELECT l.LabelId, l.LabelName, e.CreateDate, e.CreateUserId, COALESCE(u.UserGroupName, '') AS CreateUserName, l.IsSystem, l.Description, (SELECT COUNT(DISTINCT lf.FileIterationId) FROM LabelFile lf WHERE lf.LabelId = l.LabelId) AS UseCount FROM Label l JOIN Entity e ON e.EntityId = l.LabelId LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId WHERE l.LabelName = p_LabelName;
END$$

-- labels the latest versions in the folder and below, and the latest versions of the files they use
CREATE OR REPLACE PROCEDURE LabelFolderContentsAndLatestChildren(IN p_FolderId BIGINT, IN p_LabelName VARCHAR(255), IN p_Comment VARCHAR(4000), IN p_CreateUserId BIGINT)
BEGIN
  DECLARE v_id BIGINT;
  IF NOT EXISTS (SELECT 1 FROM Label WHERE LabelName = p_LabelName) AND EXISTS (SELECT 1 FROM Folder WHERE FolderId = p_FolderId) THEN
    CALL Doc_NewEntity(12, p_CreateUserId, UTC_TIMESTAMP(), 1, v_id);
    INSERT INTO Label (LabelId, LabelName, Description, IsSystem) VALUES (v_id, p_LabelName, p_Comment, 0);
    CALL Doc_Subtree(p_FolderId);
    INSERT IGNORE INTO LabelFile (LabelId, FolderId, FileIterationId)
      SELECT v_id, l.FolderId, m.TipCommittedIterationId FROM tmp_DocFolders t JOIN v_DocFolderFile l ON l.FolderId = t.FolderId
        JOIN Master m ON m.MasterId = l.FileMasterId WHERE m.TipCommittedIterationId IS NOT NULL;
    INSERT IGNORE INTO LabelFile (LabelId, FolderId, FileIterationId)
      WITH RECURSIVE c AS (SELECT lf.FileIterationId FROM LabelFile lf WHERE lf.LabelId = v_id
                           UNION SELECT cm.TipCommittedIterationId FROM c JOIN FileAssociation a ON a.FromId = c.FileIterationId
                             JOIN Iteration ci ON ci.IterationId = a.ToId JOIN Master cm ON cm.MasterId = ci.MasterId)
      SELECT v_id, (SELECT MIN(l2.FolderId) FROM v_DocFolderFile l2 WHERE l2.FileMasterId = i.MasterId), c.FileIterationId
        FROM c JOIN Iteration i ON i.IterationId = c.FileIterationId
       WHERE EXISTS (SELECT 1 FROM v_DocFolderFile l3 WHERE l3.FileMasterId = i.MasterId);
    SELECT l.LabelId, l.LabelName, e.CreateDate, e.CreateUserId, COALESCE(u.UserGroupName, '') AS CreateUserName, l.IsSystem, l.Description, (SELECT COUNT(DISTINCT lf.FileIterationId) FROM LabelFile lf WHERE lf.LabelId = l.LabelId) AS UseCount FROM Label l JOIN Entity e ON e.EntityId = l.LabelId LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId WHERE l.LabelId = v_id;
  ELSE
    SELECT l.LabelId, l.LabelName, e.CreateDate, e.CreateUserId, COALESCE(u.UserGroupName, '') AS CreateUserName, l.IsSystem, l.Description, (SELECT COUNT(DISTINCT lf.FileIterationId) FROM LabelFile lf WHERE lf.LabelId = l.LabelId) AS UseCount FROM Label l JOIN Entity e ON e.EntityId = l.LabelId LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId WHERE 1 = 0;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE DeleteLabel(IN p_LabelId BIGINT)
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_DocLabel;
  CREATE TEMPORARY TABLE tmp_DocLabel AS SELECT l.LabelId, l.LabelName, e.CreateDate, e.CreateUserId, COALESCE(u.UserGroupName, '') AS CreateUserName, l.IsSystem, l.Description, (SELECT COUNT(DISTINCT lf.FileIterationId) FROM LabelFile lf WHERE lf.LabelId = l.LabelId) AS UseCount FROM Label l JOIN Entity e ON e.EntityId = l.LabelId LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId WHERE l.LabelId = p_LabelId;
  DELETE FROM LabelFile WHERE LabelId = p_LabelId;
  DELETE FROM Label WHERE LabelId = p_LabelId;
  DELETE FROM Entity WHERE EntityId = p_LabelId;
  SELECT * FROM tmp_DocLabel;
END$$

CREATE OR REPLACE PROCEDURE UpdateLabel(IN p_LabelId BIGINT, IN p_LabelName VARCHAR(255), IN p_Comment VARCHAR(4000))
BEGIN
  IF NOT EXISTS (SELECT 1 FROM Label WHERE LabelName = p_LabelName AND LabelId <> p_LabelId) THEN
    UPDATE Label SET LabelName = p_LabelName, Description = p_Comment WHERE LabelId = p_LabelId;
  END IF;
  SELECT l.LabelId, l.LabelName, e.CreateDate, e.CreateUserId, COALESCE(u.UserGroupName, '') AS CreateUserName, l.IsSystem, l.Description, (SELECT COUNT(DISTINCT lf.FileIterationId) FROM LabelFile lf WHERE lf.LabelId = l.LabelId) AS UseCount FROM Label l JOIN Entity e ON e.EntityId = l.LabelId LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId WHERE l.LabelId = p_LabelId AND l.LabelName = p_LabelName;
END$$

DELIMITER ;
