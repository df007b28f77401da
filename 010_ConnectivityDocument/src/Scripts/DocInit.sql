-- Document service data (vault database): the root folder "$" and the defaults of the vault options
-- the document services read (FileService parses them, so each has a value).

-- the administrator the master database starts with
SET @doc_admin = 1;

INSERT INTO Entity (EntityClassId, CreateDate, CreateUserId, Active)
  SELECT 5, UTC_TIMESTAMP(), @doc_admin, 1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM Folder WHERE ParentFolderId IS NULL);
INSERT INTO Folder (FolderId, FolderName, FullName, ParentFolderId, IsLibrary)
  SELECT LAST_INSERT_ID(), '$', '$', NULL, 0 FROM DUAL WHERE ROW_COUNT() = 1;

INSERT IGNORE INTO KnowledgeOption (OptionName, OptionValue) VALUES
  ('Unique File Name Required', 'False'),
  ('Enable DWF Attachment', 'False'),
  ('DWF Publish Folder Location', ''),
  ('DWF Publish Preserve Folder Hierarchy', 'False'),
  ('DesignService.EnforceWorkingFolder', 'False'),
  ('DesignService.RequiredWorkingFolderLocation', ''),
  ('DesignService.TrackStatus', 'False'),
  ('Purge Keep Count', '1'),
  ('Purge Minimum Age', '0'),
  ('Purge Comment', '');
