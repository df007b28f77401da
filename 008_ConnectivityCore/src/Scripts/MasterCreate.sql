SET @kv_collation = (SELECT MIN(COLLATION_NAME) FROM information_schema.COLLATIONS WHERE COLLATION_NAME = @Collation);
SET @kv_stmt = CONCAT('CREATE DATABASE `', REPLACE(@SystemDatabase, '`', '``'), '`',
                      IF(@kv_collation IS NULL, ' CHARACTER SET utf8mb4', CONCAT(' COLLATE ', @kv_collation)));
PREPARE kv_create FROM @kv_stmt;
EXECUTE kv_create;
DEALLOCATE PREPARE kv_create;
