-- sp_procedure_params_rowset for MariaDB: the parameters of a procedure of the current database in the
-- columns SqlParameterCache reads. Row 0 is the return value (@RETURN_VALUE); each parameter p_Name is
-- reported as @Name (OUT p_RETURN_VALUE is the return value, not listed again). Type names are mapped to
-- the SQL Server names the cache knows. No row when the procedure does not exist.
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

DELIMITER ;
