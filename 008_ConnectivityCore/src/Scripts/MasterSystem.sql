CREATE DATABASE IF NOT EXISTS master CHARACTER SET utf8mb4;

DELIMITER $$

CREATE OR REPLACE PROCEDURE master.sp_procedure_params_rowset(IN p_procedure_name VARCHAR(128))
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

CREATE OR REPLACE FUNCTION master.DB_NAME() RETURNS VARCHAR(64) CHARSET utf8mb4
  READS SQL DATA
BEGIN
  RETURN DATABASE();
END$$

CREATE OR REPLACE FUNCTION master.DB_ID(p_Name VARCHAR(64)) RETURNS BIGINT
  READS SQL DATA
BEGIN
  RETURN (SELECT COUNT(*) FROM information_schema.SCHEMATA s
           WHERE s.SCHEMA_NAME <= p_Name
             AND EXISTS (SELECT 1 FROM information_schema.SCHEMATA x WHERE x.SCHEMA_NAME = p_Name));
END$$

CREATE OR REPLACE FUNCTION master.DATABASEPROPERTYEX(p_Database VARCHAR(64), p_Property VARCHAR(128)) RETURNS VARCHAR(255) CHARSET utf8mb4
  READS SQL DATA
BEGIN
  IF NOT EXISTS (SELECT 1 FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = p_Database) THEN
    RETURN NULL;
  END IF;
  CASE LOWER(p_Property)
    WHEN 'collation' THEN RETURN (SELECT DEFAULT_COLLATION_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = p_Database);
    WHEN 'status' THEN RETURN 'ONLINE';
    WHEN 'updateability' THEN RETURN 'READ_WRITE';
    WHEN 'useraccess' THEN RETURN 'MULTI_USER';
    WHEN 'version' THEN RETURN CAST(master.DATABASEPROPERTY(p_Database, 'Version') AS CHAR);
    ELSE RETURN NULL;
  END CASE;
END$$

CREATE OR REPLACE FUNCTION master.DATABASEPROPERTY(p_Database VARCHAR(64), p_Property VARCHAR(128)) RETURNS INT
  READS SQL DATA
BEGIN
  IF NOT EXISTS (SELECT 1 FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = p_Database) THEN
    RETURN NULL;
  END IF;
  IF LOWER(p_Property) = 'version' THEN
    RETURN CAST(SUBSTRING_INDEX(VERSION(), '.', 1) AS INT) * 10000
         + CAST(SUBSTRING_INDEX(SUBSTRING_INDEX(VERSION(), '.', 2), '.', -1) AS INT) * 100;
  END IF;
  RETURN NULL;
END$$

CREATE OR REPLACE FUNCTION master.IS_SRVROLEMEMBER(p_Role VARCHAR(128)) RETURNS INT
  READS SQL DATA SQL SECURITY INVOKER
BEGIN
  IF LOWER(p_Role) <> 'sysadmin' THEN
    RETURN 0;
  END IF;
  RETURN IF(EXISTS (SELECT 1 FROM information_schema.USER_PRIVILEGES
                     WHERE PRIVILEGE_TYPE = 'SUPER'
                       AND GRANTEE = CONCAT(QUOTE(SUBSTRING_INDEX(CURRENT_USER(), '@', 1)), '@', QUOTE(SUBSTRING_INDEX(CURRENT_USER(), '@', -1)))), 1, 0);
END$$

CREATE OR REPLACE PROCEDURE master.sp_revokedbaccess(IN p_name_in_db VARCHAR(128))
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

CREATE OR REPLACE PROCEDURE master.sp_droprolemember(IN p_rolename VARCHAR(128), IN p_membername VARCHAR(128))
BEGIN
  IF LOWER(p_rolename) = 'db_owner' THEN
    CALL master.sp_revokedbaccess(p_membername);
  END IF;
END$$

CREATE OR REPLACE PROCEDURE master.sp_helpdb(IN p_dbname VARCHAR(64))
BEGIN
  SELECT s.SCHEMA_NAME AS name,
         CONCAT(ROUND(IFNULL(SUM(t.DATA_LENGTH + t.INDEX_LENGTH), 0) / 1048576, 2), ' MB') AS db_size,
         CURRENT_USER() AS owner, master.DB_ID(s.SCHEMA_NAME) AS dbid, NULL AS created,
         CONCAT('Collation=', s.DEFAULT_COLLATION_NAME) AS status, 100 AS compatibility_level
    FROM information_schema.SCHEMATA s LEFT JOIN information_schema.TABLES t ON t.TABLE_SCHEMA = s.SCHEMA_NAME
   WHERE s.SCHEMA_NAME = p_dbname
   GROUP BY s.SCHEMA_NAME, s.DEFAULT_COLLATION_NAME;
  SELECT s.SCHEMA_NAME AS name, 1 AS fileid, CONCAT(@@datadir, s.SCHEMA_NAME, '.mdf') AS filename,
         'PRIMARY' AS filegroup, NULL AS size, 'Unlimited' AS maxsize, NULL AS growth, 'data only' AS `usage`
    FROM information_schema.SCHEMATA s WHERE s.SCHEMA_NAME = p_dbname
  UNION ALL
  SELECT CONCAT(s.SCHEMA_NAME, '_log'), 2, CONCAT(@@datadir, s.SCHEMA_NAME, '_log.ldf'),
         NULL, NULL, 'Unlimited', NULL, 'log only'
    FROM information_schema.SCHEMATA s WHERE s.SCHEMA_NAME = p_dbname;
END$$

DELIMITER ;

CREATE OR REPLACE VIEW master.sysdatabases AS
  SELECT SCHEMA_NAME AS name, master.DB_ID(SCHEMA_NAME) AS dbid FROM information_schema.SCHEMATA;

CREATE OR REPLACE VIEW master.syslogins AS
  SELECT DISTINCT User AS name, User AS loginname FROM mysql.user WHERE User <> '';

CREATE OR REPLACE VIEW master.sysprocesses AS
  SELECT ID AS spid, master.DB_ID(DB) AS dbid, USER AS loginame, DB AS dbname FROM information_schema.PROCESSLIST;

CREATE OR REPLACE SQL SECURITY INVOKER VIEW master.fn_my_permissions AS
  SELECT 'SERVER' AS entity_name, '' AS subentity_name,
         CASE PRIVILEGE_TYPE WHEN 'PROCESS' THEN 'VIEW SERVER STATE' WHEN 'SHOW VIEW' THEN 'VIEW ANY DEFINITION'
                             WHEN 'SUPER' THEN 'CONTROL SERVER' ELSE PRIVILEGE_TYPE END AS permission_name
    FROM information_schema.USER_PRIVILEGES
   WHERE GRANTEE = CONCAT(QUOTE(SUBSTRING_INDEX(CURRENT_USER(), '@', 1)), '@', QUOTE(SUBSTRING_INDEX(CURRENT_USER(), '@', -1)));
