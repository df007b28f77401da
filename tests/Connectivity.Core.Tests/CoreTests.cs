/*
 * Tests the core library in several independent classes. DatabaseTests share one CoreDatabase: a
 * database with a random name, filled from two scripts and dropped after the class. Those tests
 * call procedures through Director, SqlParameterCache, SqlAccess and SQLScript, and one of them
 * also drops a second database through KnowledgeMasters. The other classes need no database of
 * their own; they cover token encryption, a service refusing an anonymous caller, SOAP fault
 * encoding, search SQL text, unzipping and facility keys. The assembly attribute runs the test
 * classes one at a time.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Security.Cryptography;
using System.Web.Services.Protocols;
using System.Xml;

using MySqlConnector;
using Xunit;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

// Mono 6.8 crashes now and then (SIGSEGV) when these classes run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Connectivity.Core.Tests
{
	/// <summary>
	/// A database of its own on the private MariaDB (scripts/db.sh), filled through SQLScript with
	/// sp_procedure_params_rowset and the test procedures; dropped at the end.
	/// </summary>
	public class CoreDatabase : IDisposable
	{
		/// <summary>
		/// A Guid in N format is 32 hex digits, so the name is coretest_ followed by 12 of them. It
		/// is unique per fixture and still a plain identifier in unquoted SQL.
		/// </summary>
		public readonly string Name = "coretest_" + Guid.NewGuid().ToString("N").Substring(0, 12);

		/// <summary>
		/// Connects as root on the loopback server, with the port from BACKEND_DB_PORT or 3330; Run
		/// and the schema count in the drop test both use it.
		/// </summary>
		internal static string AdminConnectionString
		{
			get { return "Server=127.0.0.1;Port=" + (Environment.GetEnvironmentVariable("BACKEND_DB_PORT") ?? "3330") + ";User ID=root;Password="; }
		}

		public CoreDatabase()
		{
			Run("CREATE DATABASE " + Name);
			// Both scripts are read from the test output folder and run in this order:
			// VersionSprocs.sql under Scripts, then CoreTest.sql beside the binaries.
			string folder = AppDomain.CurrentDomain.BaseDirectory;
			using (SystemPrincipal.Assign(Name))
			using (Transaction transaction = new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresLibrary))
			{
				SQLScript.ExecuteScript(Path.Combine(folder, Path.Combine("Scripts", "VersionSprocs.sql")));
				SQLScript.ExecuteScript(Path.Combine(folder, "CoreTest.sql"));
				transaction.SetComplete();
			}
		}

		public void Dispose()
		{
			Run("DROP DATABASE IF EXISTS " + Name);
		}

		/// <summary>
		/// Opens its own admin connection with no default database, outside any principal and
		/// transaction, so it can create and drop whole databases.
		/// </summary>
		internal static void Run(string sql)
		{
			using (MySqlConnection connection = new MySqlConnection(AdminConnectionString))
			{
				connection.Open();
				using (MySqlCommand command = new MySqlCommand(sql, connection))
				{
					command.ExecuteNonQuery();
				}
			}
		}
	}

	public class DatabaseTests : IClassFixture<CoreDatabase>
	{
		private readonly CoreDatabase m_database;

		public DatabaseTests(CoreDatabase database)
		{
			m_database = database;
		}

		[Fact]
		public void DirectorReadsEachResultSetWithItsBuilder()
		{
			Int64Builder ids = new Int64Builder();
			StrBuilder names = new StrBuilder();
			using (SystemPrincipal.Assign(m_database.Name))
			using (new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresLibrary))
			{
				// With argument 2 the procedure returns two result sets. Builders are taken in the
				// order they were added, so the first set's ids go to ids and the second set's
				// names go to names.
				Director director = new Director("CoreTest_TwoSets", new object[] { 2L });
				director.AddResultSetBuilder(ids);
				director.AddResultSetBuilder(names);
				director.Execute(Director.Options.NoObjectBasedSecurity);
			}

			// The row after the script's GO line is there too.
			Assert.Equal(new object[] { 2L, 3L, 4L }, ids.Array.ToArray());
			Assert.Equal(new object[] { "two", "three", "four" }, names.Array.ToArray());
		}

		[Fact]
		public void DirectorRunsBareProcedureNameGivenAsText()
		{
			Int64Builder ids = new Int64Builder();
			using (SystemPrincipal.Assign(m_database.Name))
			using (new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresLibrary))
			{
				Director director = new Director("CoreTest_All");
				director.AddResultSetBuilder(ids);
				director.Execute(Director.Options.NoObjectBasedSecurity);
			}
			// All four rows, 1 to 4; the previous test's argument 2 selected only the last three.
			Assert.Equal(new object[] { 1L, 2L, 3L, 4L }, ids.Array.ToArray());
		}

		[Fact]
		public void SqlTypesCharsAndEnumsReachTheProcedure()
		{
			using (SystemPrincipal.Assign(m_database.Name))
			using (new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresLibrary))
			{
				SqlParameter[] parms = SqlParameterCache.GetSpParameterSet("CoreTest_Echo");
				// The parameters take five different forms: a null SqlString, a SqlDateTime, a
				// char, an enum and a bool. The echoed row shows them arriving as NULL, the same
				// date and time, the one-letter string C, the enum's number and true.
				parms[0].Value = System.Data.SqlTypes.SqlString.Null;
				parms[1].Value = new System.Data.SqlTypes.SqlDateTime(2020, 5, 17, 8, 30, 0);
				parms[2].Value = 'C';
				parms[3].Value = EntityClass.Folder;
				parms[4].Value = true;
				using (System.Data.Common.DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, "CoreTest_Echo", parms))
				{
					Assert.True(dr.Read());
					Assert.True(dr.GetSqlString(0).IsNull);
					Assert.Equal(new DateTime(2020, 5, 17, 8, 30, 0), dr.GetDateTime(1));
					Assert.Equal("C", dr.GetSqlString(2).Value);
					Assert.Equal((long)EntityClass.Folder, dr.GetInt64(3));
					Assert.True(dr.GetSqlBoolean(4).Value);
				}
			}
		}

		[Fact]
		public void CachedParameterSetCarriesOutputAndReturnValue()
		{
			using (SystemPrincipal.Assign(m_database.Name))
			using (new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresLibrary))
			{
				// With true, the set starts with the return value at index 0, before the
				// procedure's own parameters; the output parameter comes back as InputOutput.
				SqlParameter[] parms = SqlParameterCache.GetSpParameterSet("CoreTest_Count", true);
				Assert.Equal(new[] { "@RETURN_VALUE", "@MinId", "@Total" }, Array.ConvertAll(parms, p => p.ParameterName));
				Assert.Equal(ParameterDirection.ReturnValue, parms[0].Direction);
				Assert.Equal(ParameterDirection.InputOutput, parms[2].Direction);

				// MinId 3 counts ids 3 and 4, so Total is 2 and the return value is 0. In the
				// second call, MinId 10 matches nothing, giving Total 0 and a return value of 1.
				parms[1].Value = 3L;
				SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, "CoreTest_Count", parms);
				Assert.Equal(2, parms[2].Value);
				Assert.Equal(0, parms[0].Value);

				parms = SqlParameterCache.GetSpParameterSet("CoreTest_Count", true);
				parms[1].Value = 10L;
				SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, "CoreTest_Count", parms);
				Assert.Equal(0, parms[2].Value);
				Assert.Equal(1, parms[0].Value);
			}
		}

		[Fact]
		public void GivenTextSqlWithBracketNamesRuns()
		{
			// KnowledgeMasters.DropDatabase sends "DROP DATABASE [name]" from the master database.
			string doomed = m_database.Name + "_drop";
			// DropDatabase runs its statement from the master database, so one must exist on the
			// server before the call.
			CoreDatabase.Run("CREATE DATABASE IF NOT EXISTS master");
			CoreDatabase.Run("CREATE DATABASE " + doomed);
			using (SystemPrincipal.Assign())
			{
				KnowledgeMasters.DropDatabase(doomed);
			}
			// The procedures still run as written afterwards (default sql_mode for them).
			DirectorRunsBareProcedureNameGivenAsText();
			using (MySqlConnection connection = new MySqlConnection(CoreDatabase.AdminConnectionString))
			{
				connection.Open();
				MySqlCommand count = new MySqlCommand("SELECT COUNT(*) FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = @name", connection);
				count.Parameters.AddWithValue("@name", doomed);
				// The dropped schema no longer appears in information_schema.
				Assert.Equal(0L, Convert.ToInt64(count.ExecuteScalar()));
			}
		}

		[Fact]
		public void ScriptBatchesFollowDelimiterAndGoLines()
		{
			// Traced: the first line's two statements stay one batch, and the comment line is
			// dropped. DELIMITER $$ makes $$ the terminator, so the procedure body keeps its inner
			// semicolon and loses the $$. DELIMITER ; restores the semicolon, and the GO line ends
			// SELECT 3. That gives three batches, with the DELIMITER and GO lines themselves gone.
			var batches = SQLScript.SplitBatches("SELECT 1; SELECT 2;\n-- note;\nDELIMITER $$\nCREATE PROCEDURE P()\nBEGIN\n  SELECT 1;\nEND$$\nDELIMITER ;\nSELECT 3\nGO\n");
			Assert.Equal(new[] { "SELECT 1; SELECT 2;", "CREATE PROCEDURE P()\nBEGIN\n  SELECT 1;\nEND", "SELECT 3" }, batches.ToArray());
		}
	}

	public class SecurityTests
	{
		private static Token NewToken()
		{
			// User id 7 and two permissions, so a round trip can be checked field by field.
			User user = new User(7, "tester", "tester", false, "Test", "Er", "tester@localhost", DateTime.Now, 1, true);
			return new Token(user, new long[] { (long)Permission.SystemPermission.UserRead, (long)Permission.SystemPermission.VaultBackup });
		}

		[Fact]
		public void TicketRoundTrip()
		{
			Token back = Token.Decrypt(Token.Encrypt(NewToken()));
			Assert.Equal(7, back.User.Id);
			// The permission list comes back as the numbers of UserRead and VaultBackup, in the
			// order they were given.
			Assert.Equal(new long[] { 41, 62 }, back.Permissions);
		}

		[Fact]
		public void TamperedTicketIsRefused()
		{
			byte[] ticket = Convert.FromBase64String(Token.Encrypt(NewToken()));
			// The ticket is Base64, so it is decoded, one bit is flipped, and it is re-encoded.
			// Decrypt must then throw CryptographicException rather than return a changed token.
			ticket[3] ^= 0x01;
			Assert.Throws<CryptographicException>(() => Token.Decrypt(Convert.ToBase64String(ticket)));
		}
	}

	public class ServiceCallTests
	{
		[Fact]
		public void ServiceRefusesAnonymousCallerAndHandsBackTheCode()
		{
			// Called through a variable, as the web services do (see Transaction.AssignPrincipal).
			Connectivity.Core.Services.ConfigService service = new Connectivity.Core.Services.ConfigService();
			using (SystemPrincipal.Assign())
			{
				// The sink refuses before the call; the exception comes back across the context intact.
				CoreException refused = Assert.Throws<CoreException>(() => service.GetConnectionParameter());
				Assert.Equal(CoreErrCodes.TransactionInvalidPrincipal, refused.Code);
			}
		}
	}

	public class ExceptionAndSearchTests
	{
		[Fact]
		public void CoreExceptionBecomesSoapFaultWithItsCode()
		{
			// The fault's message is the error code as a number in text. Its detail holds the code
			// and the parameter as elements in the fault schema namespace.
			SoapException fault = new ExceptionEncoder(new CoreException(CoreErrCodes.DatabaseLocked, "vault1"))
				.ToSoapException("http://localhost/Services/AdminService.asmx", false);

			Assert.Equal(((int)CoreErrCodes.DatabaseLocked).ToString(), fault.Message);
			XmlNamespaceManager ns = new XmlNamespaceManager(fault.Detail.OwnerDocument.NameTable);
			ns.AddNamespace("sl", "http://faults.example/faultschema");
			Assert.Equal("201", fault.Detail.SelectSingleNode(".//sl:errorcode", ns).InnerText);
			Assert.Equal("vault1", fault.Detail.SelectSingleNode(".//sl:param", ns).InnerText);
		}

		[Fact]
		public void TraceMessageKeepsTheBracesOfAParameter()
		{
			// A parameter such as a file name may hold braces; the trace shows it as it is.
			string message = new ExceptionEncoder(new CoreException(CoreErrCodes.DatabaseLocked, "part{1}.ipt"))
				.GetTraceMessage();

			// Had the parameter been used as a format string, {1} would be read as a placeholder;
			// the assertion checks that the text passes through literally.
			Assert.Contains("part{1}.ipt", message);
		}

		[Fact]
		public void SearchConditionBuildsItsClause()
		{
			SearchCondition contains = new SearchCondition(0, string.Empty, string.Empty, "nvarchar",
				(long)SearchCondition.SearchOperatorEnum.Contains, "bolt", SearchCondition.PropertySearchType.SingleProperty);
			// Contains wraps the value in % wildcards and compares the column given to
			// ConstructSQLClause using LIKE on a Unicode literal.
			Assert.Equal("P.Value LIKE N'%bolt%'", contains.ConstructSQLClause("P.Value"));

			SearchCondition either = new SearchCondition(0, string.Empty, string.Empty, "nvarchar",
				(long)SearchCondition.SearchOperatorEnum.Contains, "bolt OR nut", SearchCondition.PropertySearchType.SingleProperty);
			// An OR inside the value splits it into two LIKE tests, joined with OR inside
			// parentheses.
			Assert.Equal("(P.Value LIKE N'%bolt%' OR P.Value LIKE N'%nut%')", either.ConstructSQLClause("P.Value"));

			SearchCondition pattern = new SearchCondition(0, string.Empty, string.Empty, "nvarchar",
				(long)SearchCondition.SearchOperatorEnum.IsExactly, "M?_1", SearchCondition.PropertySearchType.SingleProperty);
			// IsExactly still uses LIKE. The ? becomes the one-character wildcard _, while the
			// literal _ is escaped as \_ with ESCAPE '\', so M?_1 becomes M_\_1.
			Assert.Equal("P.Value LIKE N'M_\\_1' ESCAPE '\\'", pattern.ConstructSQLClause("P.Value"));

			SearchCondition number = new SearchCondition(0, string.Empty, string.Empty, "bigint",
				(long)SearchCondition.SearchOperatorEnum.GreaterThan, "12", SearchCondition.PropertySearchType.SingleProperty);
			// A bigint value is compared directly, without quotes or LIKE.
			Assert.Equal("P.Size > 12", number.ConstructSQLClause("P.Size"));
		}

		[Fact]
		public void OptionalConditionGroupsAreJoinedWithAnd()
		{
			// Two groups of optional conditions and no mandatory one: each group in parentheses,
			// its members joined with OR, the groups with AND.
			SearchCondition bolt = new SearchCondition(0, string.Empty, string.Empty, "nvarchar",
				(long)SearchCondition.SearchOperatorEnum.Contains, "bolt", SearchCondition.PropertySearchType.SingleProperty);
			bolt.CombineType = SearchCondition.CombiningOption.Optional;
			SearchCondition size = new SearchCondition(0, string.Empty, string.Empty, "bigint",
				(long)SearchCondition.SearchOperatorEnum.GreaterThan, "12", SearchCondition.PropertySearchType.SingleProperty);
			size.CombineType = SearchCondition.CombiningOption.Optional;

			SQLBuilder builder = new SQLBuilder();
			builder.AddToSelectList(new List<PropertyData> { new PropertyData(new[] { "P.Id" }) });
			// The two entries built on bolt share the first parenthesized group, joined with OR;
			// size, a separate condition, forms the second group.
			builder.AddToWhereConditions(new List<SearchData> {
				new SearchData("P.Name", "nvarchar", bolt), new SearchData("P.Title", "nvarchar", bolt), new SearchData("P.Size", "bigint", size) });
			// Line endings are normalized so the comparison holds whatever newline the builder
			// writes.
			string sql = builder.SQL.Replace("\r\n", "\n");

			Assert.Equal("WHERE\n(\nP.Name LIKE N'%bolt%'\nOR P.Title LIKE N'%bolt%'\n)\nAND (\nP.Size > 12\n)",
				sql.Substring(sql.IndexOf("WHERE")).TrimEnd());
		}
	}

	public class ZipTests
	{
		// A stream that can't seek, as a zip streamed to a pipe or a socket is written.
		class ForwardOnlyStream : MemoryStream
		{
			public override bool CanSeek { get { return false; } }
		}

		[Fact]
		public void UnzipKeepsTheDataOfEntriesWhoseSizeFollowsThem()
		{
			// A fresh folder under the temp path, deleted with all its contents in finally.
			string folder = Path.Combine(Path.GetTempPath(), "coretest_zip_" + Guid.NewGuid().ToString("N").Substring(0, 6));
			Directory.CreateDirectory(Path.Combine(folder, "out"));
			try
			{
				// Written without seeking, each entry's sizes come after its data (a data descriptor),
				// so they read as unknown (-1) when the archive is read.
				ForwardOnlyStream zipped = new ForwardOnlyStream();
				using (ICSharpCode.SharpZipLib.Zip.ZipOutputStream zip = new ICSharpCode.SharpZipLib.Zip.ZipOutputStream(zipped))
				{
					// Disposing the zip stream then finishes the archive but leaves zipped open.
					zip.IsStreamOwner = false;
					zip.PutNextEntry(new ICSharpCode.SharpZipLib.Zip.ZipEntry("Databases/vault_dbbak"));
					byte[] content = System.Text.Encoding.ASCII.GetBytes("INSERT INTO t VALUES (1);");
					zip.Write(content, 0, content.Length);
				}
				string zipFile = Path.Combine(folder, "backup.zip");
				File.WriteAllBytes(zipFile, zipped.ToArray());

				// UnzipContents reports success and recreates the entry's Databases folder under
				// out. The file holds the full written text even though its size was unknown while
				// reading.
				Assert.True(ZipUtils.UnzipContents(new FileInfo(zipFile), new DirectoryInfo(Path.Combine(folder, "out"))));
				Assert.Equal("INSERT INTO t VALUES (1);", File.ReadAllText(Path.Combine(folder, "out", "Databases", "vault_dbbak")));
			}
			finally
			{
				Directory.Delete(folder, true);
			}
		}
	}

	public class FacilityTests
	{
		[Fact]
		public void FacilityWithoutItsKeyIsRefused()
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml("<facilities><facility name=\"ObjectBasedSecurity\" displayname=\"Object security\" key=\"guess\" /></facilities>");

			// Assert.Throws needs exactly Exception, not a subclass. The key guess doesn't match,
			// so Create throws a message that names the facility.
			Exception refused = Assert.Throws<Exception>(() => new FacilityConfiguration().Create(null, null, doc.DocumentElement));
			Assert.Equal("Invalid key for ObjectBasedSecurity facility.", refused.Message);

			// After the refused Create, the shared instance reports the facility as off and holds
			// no facilities.
			Assert.False(FacilityConfiguration.Instance().CheckFacility("ObjectBasedSecurity"));
			Assert.Equal(0, FacilityConfiguration.Instance().Count);
		}
	}
}
