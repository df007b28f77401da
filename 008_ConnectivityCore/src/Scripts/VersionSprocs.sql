DELIMITER $$

CREATE OR REPLACE PROCEDURE sp_procedure_params_rowset(IN p_procedure_name VARCHAR(128))
  READS SQL DATA
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_procedure_params_rowset;
  CREATE TEMPORARY TABLE tmp_procedure_params_rowset (
    ORDINAL_POSITION INT NOT NULL,
    PARAMETER_NAME VARCHAR(130) NOT NULL,
    TYPE_NAME VARCHAR(30) NOT NULL,
    PARAMETER_TYPE SMALLINT NOT NULL,
    CHARACTER_OCTET_LENGTH INT NULL,
    NUMERIC_PRECISION SMALLINT NULL,
    NUMERIC_SCALE SMALLINT NULL,
    CHARACTER_MAXIMUM_LENGTH INT NULL
  );

  IF EXISTS (SELECT 1 FROM information_schema.ROUTINES
              WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = p_procedure_name AND ROUTINE_TYPE = 'PROCEDURE') THEN
    INSERT INTO tmp_procedure_params_rowset VALUES (0, '@RETURN_VALUE', 'int', 4, NULL, 10, 0, NULL);

    INSERT INTO tmp_procedure_params_rowset
    SELECT p.ORDINAL_POSITION,
           CONCAT('@', IF(LEFT(p.PARAMETER_NAME, 2) = 'p_', SUBSTRING(p.PARAMETER_NAME, 3), p.PARAMETER_NAME)),
           CASE LOWER(p.DATA_TYPE)
             WHEN 'bigint' THEN 'bigint'
             WHEN 'int' THEN 'int'
             WHEN 'mediumint' THEN 'int'
             WHEN 'smallint' THEN 'smallint'
             WHEN 'tinyint' THEN IF(p.DTD_IDENTIFIER LIKE 'tinyint(1)%', 'bit', 'tinyint')
             WHEN 'bit' THEN 'bit'
             WHEN 'decimal' THEN 'decimal'
             WHEN 'double' THEN 'float'
             WHEN 'float' THEN 'real'
             WHEN 'datetime' THEN 'datetime'
             WHEN 'timestamp' THEN 'datetime'
             WHEN 'date' THEN 'datetime'
             WHEN 'char' THEN IF(p.CHARACTER_MAXIMUM_LENGTH = 36, 'uniqueidentifier', 'nchar')
             WHEN 'varchar' THEN 'nvarchar'
             WHEN 'tinytext' THEN 'ntext'
             WHEN 'text' THEN 'ntext'
             WHEN 'mediumtext' THEN 'ntext'
             WHEN 'longtext' THEN 'ntext'
             WHEN 'binary' THEN 'binary'
             WHEN 'varbinary' THEN 'varbinary'
             WHEN 'tinyblob' THEN 'image'
             WHEN 'blob' THEN 'image'
             WHEN 'mediumblob' THEN 'image'
             WHEN 'longblob' THEN 'image'
             ELSE 'sql_variant'
           END,
           IF(p.PARAMETER_MODE = 'IN', 1, 2),
           IF(p.CHARACTER_OCTET_LENGTH > 2147483647, 2147483647, p.CHARACTER_OCTET_LENGTH),
           p.NUMERIC_PRECISION,
           p.NUMERIC_SCALE,
           IF(p.CHARACTER_MAXIMUM_LENGTH > 2147483647, 2147483647, p.CHARACTER_MAXIMUM_LENGTH)
      FROM information_schema.PARAMETERS p
     WHERE p.SPECIFIC_SCHEMA = DATABASE() AND p.SPECIFIC_NAME = p_procedure_name
       AND p.ROUTINE_TYPE = 'PROCEDURE' AND p.PARAMETER_MODE IS NOT NULL
       AND p.PARAMETER_NAME <> 'p_RETURN_VALUE';
  END IF;

  SELECT PARAMETER_NAME, TYPE_NAME, PARAMETER_TYPE, CHARACTER_OCTET_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE,
         CHARACTER_MAXIMUM_LENGTH
    FROM tmp_procedure_params_rowset
   ORDER BY ORDINAL_POSITION;

  DROP TEMPORARY TABLE tmp_procedure_params_rowset;
END$$

CREATE OR REPLACE FUNCTION object_id(p_Name VARCHAR(255)) RETURNS BIGINT
  READS SQL DATA
BEGIN
  RETURN (SELECT MIN(id) FROM sysobjects
           WHERE name = REPLACE(REPLACE(REPLACE(REPLACE(p_Name, '[dbo].', ''), 'dbo.', ''), '[', ''), ']', ''));
END$$

CREATE OR REPLACE FUNCTION OBJECTPROPERTY(p_Id BIGINT, p_Property VARCHAR(64)) RETURNS INT
  READS SQL DATA
BEGIN
  DECLARE v_name VARCHAR(255);
  DECLARE v_type VARCHAR(2);
  SELECT MIN(name), MIN(xtype) INTO v_name, v_type FROM sysobjects WHERE id = p_Id;
  IF v_name IS NULL THEN
    RETURN NULL;
  END IF;
  CASE LOWER(p_Property)
    WHEN 'isprocedure' THEN RETURN v_type = 'P';
    WHEN 'isview' THEN RETURN v_type = 'V';
    WHEN 'isusertable' THEN RETURN v_type = 'U';
    WHEN 'isscalarfunction' THEN RETURN v_type = 'FN';
    WHEN 'isinlinefunction' THEN RETURN 0;
    WHEN 'istablefunction' THEN RETURN 0;
    WHEN 'ismsshipped' THEN RETURN LOWER(v_name) IN ('sysobjects', 'sysusers', 'sysfiles', 'object_id', 'objectproperty')
                                   OR LOWER(v_name) LIKE 'sp\_%';
    ELSE RETURN NULL;
  END CASE;
END$$

CREATE OR REPLACE PROCEDURE sp_revokedbaccess(IN p_name_in_db VARCHAR(128))
BEGIN
  DECLARE v_host VARCHAR(255);
  DECLARE v_done INT DEFAULT 0;
  DECLARE c_hosts CURSOR FOR SELECT Host FROM mysql.db WHERE Db = DATABASE() AND User = p_name_in_db;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET v_done = 1;
  OPEN c_hosts;
  hosts: LOOP
    FETCH c_hosts INTO v_host;
    IF v_done = 1 THEN
      LEAVE hosts;
    END IF;
    SET @kv_stmt = CONCAT('REVOKE ALL PRIVILEGES ON `', REPLACE(DATABASE(), '`', '``'), '`.* FROM ', QUOTE(p_name_in_db), '@', QUOTE(v_host));
    PREPARE kv_st FROM @kv_stmt;
    EXECUTE kv_st;
    DEALLOCATE PREPARE kv_st;
  END LOOP;
  CLOSE c_hosts;
END$$

CREATE OR REPLACE PROCEDURE sp_droprolemember(IN p_rolename VARCHAR(128), IN p_membername VARCHAR(128))
BEGIN
  IF LOWER(p_rolename) = 'db_owner' THEN
    CALL sp_revokedbaccess(p_membername);
  END IF;
END$$

CREATE OR REPLACE PROCEDURE GetKnowledgeOption(IN p_OptionName VARCHAR(255), OUT p_OptionValue VARCHAR(4000))
BEGIN
  SET p_OptionValue = (SELECT OptionValue FROM KnowledgeOption WHERE OptionName = p_OptionName);
END$$

CREATE OR REPLACE PROCEDURE SetKnowledgeOption(IN p_OptionName VARCHAR(255), IN p_OptionValue VARCHAR(4000))
BEGIN
  IF p_OptionValue IS NULL THEN
    DELETE FROM KnowledgeOption WHERE OptionName = p_OptionName;
  ELSE
    INSERT INTO KnowledgeOption (OptionName, OptionValue) VALUES (p_OptionName, p_OptionValue)
      ON DUPLICATE KEY UPDATE OptionValue = p_OptionValue;
  END IF;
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
  SELECT SCHEMA_NAME, SCHEMA_NAME, 0 AS IsReadOnly
    FROM information_schema.SCHEMATA
   WHERE SCHEMA_NAME NOT IN ('information_schema', 'mysql', 'performance_schema', 'sys', 'master');
END$$

DELIMITER ;
