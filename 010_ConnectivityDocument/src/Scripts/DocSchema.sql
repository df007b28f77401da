-- Document service schema (vault database), run after VaultSchema.sql by DesignVaultServiceInstall.
-- Folders, files and labels are entities (Entity, Master, Iteration of VaultSchema.sql): a folder is an
-- Entity of class 5, a file master an Entity of class 9 with a Master row, a file version an Entity of
-- class 10 with an Iteration row. Folder contents are Association rows (folder -> file master, class 6;
-- folder -> folder, class 7), the links the search relationships registered by the install read.

CREATE TABLE IF NOT EXISTS Folder (
  FolderId BIGINT NOT NULL PRIMARY KEY,
  FolderName VARCHAR(255) NOT NULL,
  FullName VARCHAR(2000) NOT NULL,
  ParentFolderId BIGINT NULL,
  IsLibrary TINYINT(1) NOT NULL DEFAULT 0,
  FullUncPath VARCHAR(2000) NULL,
  KEY IX_Folder_Parent (ParentFolderId),
  KEY IX_Folder_FullName (FullName(255))
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS FileMaster (
  FileMasterId BIGINT NOT NULL PRIMARY KEY,
  CheckedOut TINYINT(1) NOT NULL DEFAULT 0,
  CheckoutFolderId BIGINT NULL,
  CheckoutLocalSpec VARCHAR(2000) NULL,
  CheckoutMachine VARCHAR(255) NULL,
  CheckoutUserId BIGINT NULL,
  FileClassification BIGINT NOT NULL DEFAULT 0,
  Hidden TINYINT(1) NOT NULL DEFAULT 0,
  Locked TINYINT(1) NOT NULL DEFAULT 0,
  FileStatus INT NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS FileIteration (
  FileIterationId BIGINT NOT NULL PRIMARY KEY,
  FileName VARCHAR(255) NOT NULL,
  CheckinDate DATETIME NULL,
  ModDate DATETIME NULL,
  Checksum INT NOT NULL DEFAULT 0,
  FileSize BIGINT NOT NULL DEFAULT 0,
  BomXml LONGTEXT NULL,
  KEY IX_FileIteration_Name (FileName)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- parent file version -> child file version (dependency or attachment)
CREATE TABLE IF NOT EXISTS FileAssociation (
  FileAssociationId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  FromId BIGINT NOT NULL,
  ToId BIGINT NOT NULL,
  IsDependency TINYINT(1) NOT NULL,
  Source VARCHAR(2000) NULL,
  CreateDate DATETIME NOT NULL,
  CreateUserId BIGINT NOT NULL,
  KEY IX_FileAssociation_From (FromId),
  KEY IX_FileAssociation_To (ToId)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS Label (
  LabelId BIGINT NOT NULL PRIMARY KEY,
  LabelName VARCHAR(255) NOT NULL,
  Description VARCHAR(4000) NULL,
  IsSystem TINYINT(1) NOT NULL DEFAULT 0,
  UNIQUE KEY UX_Label_Name (LabelName)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS LabelFile (
  LabelId BIGINT NOT NULL,
  FolderId BIGINT NOT NULL,
  FileIterationId BIGINT NOT NULL,
  PRIMARY KEY (LabelId, FolderId, FileIterationId)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS FileNamingScheme (
  SchemeId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(255) NOT NULL,
  Description VARCHAR(4000) NULL,
  Prefix VARCHAR(255) NULL,
  Suffix VARCHAR(255) NULL,
  StartNumber BIGINT NOT NULL,
  FieldLength INT NOT NULL,
  IsDefault TINYINT(1) NOT NULL DEFAULT 0,
  NextNumber BIGINT NOT NULL,
  UNIQUE KEY UX_FileNamingScheme_Name (Name)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS UnitOfMeasure (
  UofMID BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  UnitName VARCHAR(255) NOT NULL,
  Abbreviation VARCHAR(255) NOT NULL,
  Conversion DOUBLE NOT NULL,
  BaseUofMID BIGINT NOT NULL DEFAULT 0,
  SystemUofM TINYINT(1) NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE IF NOT EXISTS BOMStructure (
  BOMStructureId BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Name VARCHAR(255) NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- file version with its folder path, the common row the file procedures return
CREATE OR REPLACE VIEW v_DocFile AS
SELECT fi.FileIterationId, e.CreateDate, e.CreateUserId, COALESCE(u.UserGroupName, '') AS CreateUserName, e.Active,
       i.MasterId AS FileMasterId, i.IterationNumber, i.Comment, fi.FileName, fi.CheckinDate, fi.Checksum, fi.FileSize,
       fi.ModDate, fm.CheckedOut, fm.CheckoutFolderId, fm.CheckoutLocalSpec, fm.CheckoutMachine, fm.CheckoutUserId,
       COALESCE((SELECT MAX(ci.IterationNumber) FROM Iteration ci JOIN FileIteration cfi ON cfi.FileIterationId = ci.IterationId
                  WHERE ci.MasterId = i.MasterId AND cfi.CheckinDate IS NOT NULL), 0) AS MaxCheckinIterationNumber,
       fm.FileClassification, fm.Hidden, fm.Locked, fm.FileStatus
FROM FileIteration fi
JOIN Iteration i ON i.IterationId = fi.FileIterationId
JOIN Entity e ON e.EntityId = fi.FileIterationId
JOIN FileMaster fm ON fm.FileMasterId = i.MasterId
LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId;

CREATE OR REPLACE VIEW v_DocLatestFile AS
SELECT f.* FROM v_DocFile f JOIN Master m ON m.MasterId = f.FileMasterId AND m.TipIterationId = f.FileIterationId;

CREATE OR REPLACE VIEW v_DocFolder AS
SELECT fo.FolderId, fo.FolderName, fo.FullName, fo.ParentFolderId, e.CreateDate, e.CreateUserId, e.Active, fo.IsLibrary,
       COALESCE(u.UserGroupName, '') AS CreateUserName,
       (SELECT COUNT(*) FROM Folder c WHERE c.ParentFolderId = fo.FolderId) AS ChildCount, fo.FullUncPath
FROM Folder fo
JOIN Entity e ON e.EntityId = fo.FolderId
LEFT JOIN v_User u ON u.UserGroupID = e.CreateUserId;

-- folder -> file master links
CREATE OR REPLACE VIEW v_DocFolderFile AS
SELECT a.FromId AS FolderId, a.ToId AS FileMasterId FROM Association a WHERE a.EntityClassId = 6;

CREATE OR REPLACE VIEW v_FileAttachmentClass AS SELECT CAST(11 AS SIGNED) AS EntityClassId;
CREATE OR REPLACE VIEW v_ItemFileDesignDocumentationLinkClass AS SELECT CAST(NULL AS SIGNED) AS EntityClassId FROM DUAL WHERE 1 = 0;
CREATE OR REPLACE VIEW v_ItemAllComponentLinkClass AS SELECT CAST(NULL AS SIGNED) AS EntityClassId FROM DUAL WHERE 1 = 0;
