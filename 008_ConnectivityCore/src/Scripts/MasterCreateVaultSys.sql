SET @kv_login = @User;
SET @kv_secret = @Password;
SET @kv_grant = IF(@issystem, 'ALL PRIVILEGES ON *.* TO %U WITH GRANT OPTION',
                   'SELECT, INSERT, UPDATE, DELETE, EXECUTE, CREATE TEMPORARY TABLES, LOCK TABLES, SHOW VIEW ON *.* TO %U');

SET @kv_account = CONCAT(QUOTE(@kv_login), '@''%''');
SET @kv_stmt = CONCAT('CREATE USER IF NOT EXISTS ', @kv_account, ' IDENTIFIED BY ', QUOTE(@kv_secret));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;
SET @kv_stmt = CONCAT('ALTER USER ', @kv_account, ' IDENTIFIED BY ', QUOTE(@kv_secret));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;
SET @kv_stmt = CONCAT('GRANT ', REPLACE(@kv_grant, '%U', @kv_account));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;

SET @kv_account = CONCAT(QUOTE(@kv_login), '@''localhost''');
SET @kv_stmt = CONCAT('CREATE USER IF NOT EXISTS ', @kv_account, ' IDENTIFIED BY ', QUOTE(@kv_secret));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;
SET @kv_stmt = CONCAT('ALTER USER ', @kv_account, ' IDENTIFIED BY ', QUOTE(@kv_secret));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;
SET @kv_stmt = CONCAT('GRANT ', REPLACE(@kv_grant, '%U', @kv_account));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;

SET @kv_account = CONCAT(QUOTE(@kv_login), '@''127.0.0.1''');
SET @kv_stmt = CONCAT('CREATE USER IF NOT EXISTS ', @kv_account, ' IDENTIFIED BY ', QUOTE(@kv_secret));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;
SET @kv_stmt = CONCAT('ALTER USER ', @kv_account, ' IDENTIFIED BY ', QUOTE(@kv_secret));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;
SET @kv_stmt = CONCAT('GRANT ', REPLACE(@kv_grant, '%U', @kv_account));
PREPARE kv_st FROM @kv_stmt; EXECUTE kv_st; DEALLOCATE PREPARE kv_st;
