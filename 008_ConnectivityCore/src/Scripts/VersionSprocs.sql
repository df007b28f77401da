DELIMITER $$

CREATE OR REPLACE PROCEDURE GetKnowledgeOption(IN p_OptionName VARCHAR(255), OUT p_OptionValue VARCHAR(4000))
BEGIN
  SET p_OptionValue = (SELECT OptionValue FROM KnowledgeOption WHERE OptionName = p_OptionName);
END$$

CREATE OR REPLACE PROCEDURE SetKnowledgeOption(IN p_OptionName VARCHAR(255), IN p_OptionValue VARCHAR(4000))
BEGIN
  INSERT INTO KnowledgeOption (OptionName, OptionValue) VALUES (p_OptionName, p_OptionValue)
    ON DUPLICATE KEY UPDATE OptionValue = p_OptionValue;
END$$

CREATE OR REPLACE PROCEDURE GetBigKnowledgeOption(IN p_OptionName VARCHAR(255))
BEGIN
  SELECT OptionValue FROM BigKnowledgeOption WHERE OptionName = p_OptionName;
END$$

CREATE OR REPLACE PROCEDURE SetBigKnowledgeOption(IN p_OptionName VARCHAR(255), IN p_OptionValue LONGTEXT)
BEGIN
  INSERT INTO BigKnowledgeOption (OptionName, OptionValue) VALUES (p_OptionName, p_OptionValue)
    ON DUPLICATE KEY UPDATE OptionValue = p_OptionValue;
END$$

CREATE OR REPLACE PROCEDURE MIGRATE_SetBigKnowledgeOption(IN p_OptionName VARCHAR(255), IN p_OptionValue LONGTEXT)
BEGIN
  CALL SetBigKnowledgeOption(p_OptionName, p_OptionValue);
END$$

CREATE OR REPLACE PROCEDURE migrate_SetLocalOption(IN p_Id BIGINT, IN p_OptionName VARCHAR(255), IN p_OptionValue VARCHAR(4000))
BEGIN
  CALL SetKnowledgeOption(p_OptionName, p_OptionValue);
END$$

CREATE OR REPLACE PROCEDURE GetProducts()
BEGIN
  SELECT ProductName, DisplayName, Version FROM Product ORDER BY ProductName;
END$$

CREATE OR REPLACE PROCEDURE SetProduct(IN p_ProductName VARCHAR(255), IN p_DisplayName VARCHAR(255), IN p_Version VARCHAR(64))
BEGIN
  INSERT INTO Product (ProductName, DisplayName, Version) VALUES (p_ProductName, p_DisplayName, p_Version)
    ON DUPLICATE KEY UPDATE DisplayName = p_DisplayName, Version = p_Version;
END$$

CREATE OR REPLACE PROCEDURE GetFacilities()
BEGIN
  SELECT Name, DisplayName FROM Facility ORDER BY Name;
END$$

CREATE OR REPLACE PROCEDURE SetFacility(IN p_Name VARCHAR(255), IN p_DisplayName VARCHAR(255))
BEGIN
  INSERT INTO Facility (Name, DisplayName) VALUES (p_Name, p_DisplayName)
    ON DUPLICATE KEY UPDATE DisplayName = p_DisplayName;
END$$

CREATE OR REPLACE PROCEDURE ClearFacilities()
BEGIN
  DELETE FROM Facility;
END$$

CREATE OR REPLACE PROCEDURE ReturnTimestamp()
BEGIN
  DECLARE v DATETIME;
  SET v = UTC_TIMESTAMP();
  SELECT v;
END$$

CREATE OR REPLACE PROCEDURE GetFragmentedIndexes(IN p_ScanDensity DECIMAL(10,2), IN p_LogicalFrag DECIMAL(10,2), IN p_PageCount INT)
BEGIN
  SELECT TABLE_NAME FROM information_schema.TABLES
   WHERE TABLE_SCHEMA = DATABASE() AND ENGINE = 'InnoDB' AND DATA_FREE > 0
     AND DATA_LENGTH / 16384 >= p_PageCount
     AND DATA_FREE * 100 / (DATA_LENGTH + DATA_FREE) >= p_LogicalFrag;
END$$

CREATE OR REPLACE PROCEDURE DefragmentIndexes(IN p_TableName VARCHAR(255))
BEGIN
  IF EXISTS (SELECT 1 FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = p_TableName) THEN
    SET @s = CONCAT('OPTIMIZE TABLE `', REPLACE(p_TableName, '`', '``'), '`');
    PREPARE st FROM @s;
    EXECUTE st;
    DEALLOCATE PREPARE st;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE GetAllDBFiles()
BEGIN
  SELECT SCHEMA_NAME, SCHEMA_NAME, CAST(0 AS UNSIGNED) = 1 AS IsReadOnly
    FROM information_schema.SCHEMATA
   WHERE SCHEMA_NAME NOT IN ('information_schema', 'mysql', 'performance_schema', 'sys', 'master');
END$$

DELIMITER ;
