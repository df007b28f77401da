/*
 * Checks SqlAccess.MapDialect, which turns SQL Server style text into MariaDB text, by comparing
 * fixed inputs with their expected output; no database is touched. Each input copies the statement
 * of the caller named in the comment above it.
 */
using Xunit;

using Connectivity.Core.Database;

namespace Connectivity.Core.Tests
{
	/// <summary>
	/// The SQL Server dialect of the code's SQL text in its MariaDB form (SqlAccess.MapDialect).
	/// </summary>
	public class DialectTests
	{
		[Fact]
		public void SystemNamesLoseTheDboSchemaOnly()
		{
			// KnowledgeMasters.DoesDbExist and GetDatabaseUsers.
			Assert.Equal("SELECT count(*) FROM master.sysdatabases WHERE name=@databaseName",
				SqlAccess.MapDialect("SELECT count(*) FROM master.dbo.sysdatabases WHERE name=@databaseName"));
			// Both dbo. and [dbo]. are removed, but only as a whole schema qualifier: mydbo.x and
			// dbo_flag in the next line stay as they are.
			Assert.Equal("select name from sysusers where uid not in (select uid from sysobjects)",
				SqlAccess.MapDialect("select name from dbo.sysusers where uid not in (select uid from [dbo].sysobjects)"));
			Assert.Equal("SELECT mydbo.x, t.dbo_flag FROM t", SqlAccess.MapDialect("SELECT mydbo.x, t.dbo_flag FROM t"));
			// The server-scoped permissions function moves into master and loses its argument
			// list.
			Assert.Equal("SELECT 1 FROM master.fn_my_permissions AS f1",
				SqlAccess.MapDialect("SELECT 1 FROM fn_my_permissions(null, 'server') AS f1"));
		}

		/// <summary>
		/// An IF EXISTS block becomes an anonymous compound statement, with each line of its body a
		/// statement ending in a semicolon. VIEW SERVER STATE becomes GRANT PROCESS on *.*, and
		/// VIEW ANY DEFINITION becomes GRANT SHOW VIEW on *.*. A leading use becomes its own USE
		/// statement, and EXEC with arguments becomes CALL with parentheses.
		/// </summary>
		[Fact]
		public void IfExistsBlocksBecomeCompoundStatements()
		{
			// KnowledgeMasters.GrantSQLPermissions: one statement a line, the server permissions as MariaDB's.
			Assert.Equal("BEGIN NOT ATOMIC IF EXISTS (select * from master.syslogins where loginname = 'kv' ) THEN " +
				"GRANT PROCESS ON *.* TO [kv]; GRANT SHOW VIEW ON *.* TO [kv]; END IF; END",
				SqlAccess.MapDialect("if exists (select * from master.dbo.syslogins where loginname = 'kv' )\r\n\tBEGIN\r\n\t\tGRANT VIEW SERVER STATE TO [kv]\r\n\t\tGRANT VIEW ANY DEFINITION TO [kv]\r\n\tEND"));
			// DatabaseLocking.LegacyRevokeSiteAccess: in another database, EXEC as CALL.
			Assert.Equal("USE [vault];\nBEGIN NOT ATOMIC IF EXISTS (select 1 from sysusers where name = 'site' ) THEN CALL sp_droprolemember('db_owner', 'site'); END IF; END",
				SqlAccess.MapDialect("use [vault] if exists (select 1 from sysusers where name = 'site' )\r\n   BEGIN\r\n      EXEC sp_droprolemember 'db_owner', 'site'\r\n   END"));
			// The same rewrite applies to NOT EXISTS and when BEGIN follows the condition on its
			// own line.
			Assert.StartsWith("BEGIN NOT ATOMIC IF NOT EXISTS (select 1) THEN",
				SqlAccess.MapDialect("IF NOT EXISTS (select 1) BEGIN\n DELETE FROM t\nEND"));
			// KnowledgeMasters.SetSingleUser (before a database is dropped): the other sessions on it end.
			Assert.Equal("BEGIN NOT ATOMIC FOR p IN (SELECT ID FROM information_schema.PROCESSLIST WHERE DB = 'v]1' AND ID <> CONNECTION_ID()) DO KILL p.ID; END FOR; END",
				SqlAccess.MapDialect("ALTER DATABASE [v]]1] SET SINGLE_USER WITH ROLLBACK IMMEDIATE"));
			// The name [v]]1] loses its brackets, with ]] becoming ], and is quoted as 'v]1' in
			// the kill loop above. MULTI_USER needs nothing, so it becomes the no-op DO 0.
			Assert.Equal("DO 0", SqlAccess.MapDialect("ALTER DATABASE [v1] SET MULTI_USER WITH ROLLBACK IMMEDIATE"));
			// Other text passes as it is.
			Assert.Equal("SELECT @x FROM t", SqlAccess.MapDialect("SELECT @x FROM t"));
			// EXISTS outside an IF block is left untouched.
			Assert.Equal("SELECT 1 WHERE EXISTS (SELECT 1)", SqlAccess.MapDialect("SELECT 1 WHERE EXISTS (SELECT 1)"));
		}

		[Fact]
		public void TableVariablesBecomeTemporaryTables()
		{
			// ObjectsImpl.SQLBuilder with IdentifierTable: one auxiliary statement a line, then the query.
			string batch = "DECLARE @Identifiers1 TABLE (Id BIGINT)\n" +
				"INSERT INTO @Identifiers1 SELECT Value FROM uf_TextSplitToBigIntArray(N'4,5', N',')\n" +
				"INSERT INTO vw_AuditLog (EntityId) SELECT Id FROM @Identifiers1\n\n" +
				"SELECT\na.EntityId\nFROM Property AS a\nINNER JOIN (SELECT Id FROM @Identifiers1) AS t1 ON t1.Id=a.EntityId\n";
			Assert.Equal("DROP TEMPORARY TABLE IF EXISTS Identifiers1; CREATE TEMPORARY TABLE Identifiers1 (Id BIGINT);\n" +
				"INSERT INTO Identifiers1 SELECT Value FROM JSON_TABLE(CONCAT('[', '4,5', ']'), '$[*]' COLUMNS (Value BIGINT PATH '$')) AS split1;\n" +
				"INSERT INTO vw_AuditLog (EntityId) SELECT Id FROM Identifiers1;\n\n" +
				"SELECT\na.EntityId\nFROM Property AS a\nINNER JOIN (SELECT Id FROM Identifiers1) AS t1 ON t1.Id=a.EntityId\n",
				SqlAccess.MapDialect(batch));
		}
	}
}
