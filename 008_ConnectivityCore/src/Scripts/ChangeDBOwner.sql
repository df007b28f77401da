SET @kv_owner = @SystemUser;
SET @kv_stmt = CONCAT('GRANT ALL PRIVILEGES ON `', REPLACE(DATABASE(), '`', '``'), '`.* TO ', QUOTE(@kv_owner), '@''%'' WITH GRANT OPTION');
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;
