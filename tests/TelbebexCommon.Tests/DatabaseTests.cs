/*
 * Checks the Database wrapper on both engine types against one scratch database. xUnit builds one
 * ScratchDatabase for the whole DatabaseTests class; it creates the database and its goods table
 * over the MYSQL type, and its disposal after the last test drops the database. Rows pile up
 * across tests in that one table, so each test inserts under a Name of its own, and the theories
 * add the engine type to it.
 */
using System;
using System.Data;
using Telbebex.Data;
using Xunit;

namespace TelbebexCommon.Tests {
	/// <summary>A scratch database on the test MariaDB server (.ci/services), dropped at the end.</summary>
	public sealed class ScratchDatabase : IDisposable {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		/// <summary>
		/// Eight hex digits of a new GUID keep the name a plain identifier, so it can be joined as
		/// is into the CREATE and DROP statements.
		/// </summary>
		public readonly string Name = "scratch_" + Guid.NewGuid().ToString("N").Substring(0, 8);

		public ScratchDatabase() {
			// This is set before any connection opens, because the MSSQL cases below open this
			// same database by name.
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			using (var server = Open("", Database.DatabaseTypes.MYSQL))
				server.ExecuteNonQuery("Direct CREATE DATABASE " + Name);
			using (var db = Open(Name, Database.DatabaseTypes.MYSQL))
				db.ExecuteNonQuery("Direct CREATE TABLE goods (ID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(50), Note VARCHAR(50), PriceOut1 DOUBLE)");
		}

		public static Database Open(string name, Database.DatabaseTypes type) => new Database(Server, "root", "telbebex", name, type);

		public void Dispose() {
			using (var server = Open("", Database.DatabaseTypes.MYSQL))
				server.ExecuteNonQuery("Direct DROP DATABASE " + Name);
		}
	}

	public class DatabaseTests : IClassFixture<ScratchDatabase> {
		private readonly ScratchDatabase scratch;
		public DatabaseTests(ScratchDatabase scratch) => this.scratch = scratch;

		[Theory]
		[InlineData(Database.DatabaseTypes.MYSQL)]
		[InlineData(Database.DatabaseTypes.MSSQL)]
		public void PositionalParametersBindInOrderAndSkipQuotedMarks(Database.DatabaseTypes type) {
			using (var db = ScratchDatabase.Open(scratch.Name, type)) {
				string name = "O'Brien " + type;
				// The two placeholders bind name and then 2.5, in order, while the ? inside 'why?'
				// stays part of the literal. The apostrophe in the bound name must not break the
				// statement.
				db.ExecuteNonQuery("INSERT INTO goods (Name, Note, PriceOut1) VALUES (?, 'why?', ?)", name, 2.5);
				var row = db.ExecuteDataset("SELECT Note, PriceOut1 FROM goods WHERE Name = ?", new object[] { name }).Tables[0].Rows[0];
				Assert.Equal("why?", row["Note"]);
				Assert.Equal(2.5, Convert.ToDouble(row["PriceOut1"]));
			}
		}

		[Theory]
		[InlineData(Database.DatabaseTypes.MYSQL)]
		[InlineData(Database.DatabaseTypes.MSSQL)]
		public void TSqlOfThePartsRunsOnEachEngine(Database.DatabaseTypes type) {
			using (var db = ScratchDatabase.Open(scratch.Name, type)) {
				db.ExecuteNonQuery("INSERT INTO goods (Name, PriceOut1) VALUES (?, ?)", "first " + type, 1.0);
				db.ExecuteNonQuery("INSERT INTO goods (Name, PriceOut1) VALUES (?, ?)", "last " + type, 9.0);
				// TOP 1 and bracketed names are written for MS SQL but must run on the MYSQL type
				// too. The row just inserted holds the highest AUTO_INCREMENT ID.
				Assert.Equal("last " + type, db.ExecuteScalar("SELECT TOP 1 [Name] FROM goods ORDER BY [ID] DESC"));
				if (type == Database.DatabaseTypes.MSSQL) {
					Assert.Equal("none", db.ExecuteScalar("SELECT ISNULL(Note, 'none') FROM goods WHERE Name = ?", "last " + type));
					// For "last MSSQL", LEN gives 10. Both sides are compared as long, whatever
					// integer type the engine returns.
					Assert.Equal((long)("last " + type).Length, Convert.ToInt64(db.ExecuteScalar("SELECT LEN(Name) FROM goods WHERE Name = ?", "last " + type)));
					Assert.Equal(DateTime.Today, Convert.ToDateTime(db.ExecuteScalar("SELECT GETDATE()")).Date);
				}
			}
		}

		[Fact]
		public void ABackslashInAParameterIsStoredAsGivenOnMsSql() {
			using (var db = ScratchDatabase.Open(scratch.Name, Database.DatabaseTypes.MSSQL)) {
				db.ExecuteNonQuery("INSERT INTO goods (Name, Note) VALUES (?, ?)", "backslash", @"a\b");
				Assert.Equal(@"a\b", db.ExecuteScalar("SELECT Note FROM goods WHERE Name = 'backslash'"));
			}
		}

		[Fact]
		public void DirectStatementsRunAsWritten() {
			using (var db = ScratchDatabase.Open(scratch.Name, Database.DatabaseTypes.MYSQL)) {
				db.ExecuteNonQuery("INSERT INTO goods (Name) VALUES (?)", "direct");
				// Without "Direct " the [x] would become a column name; as written it stays a literal.
				Assert.Equal("[x]", db.ExecuteScalar("Direct SELECT '[x]' FROM goods WHERE Name = ?", "direct"));
				Assert.Equal(1L, Convert.ToInt64(db.ExecuteScalar("Direct SELECT COUNT(*) FROM goods WHERE Name = ?", "direct")));
			}
		}

		[Fact]
		public void NamedTableOrParameter() {
			using (var db = ScratchDatabase.Open(scratch.Name, Database.DatabaseTypes.MYSQL)) {
				db.ExecuteNonQuery("INSERT INTO goods (Name) VALUES (?)", "table");
				// With no placeholder, the string argument names the result table. In the next
				// line, which has one ?, the same kind of argument is bound as the parameter.
				Assert.True(db.ExecuteDataset("SELECT * FROM goods", "goods").Tables.Contains("goods"));
				Assert.Equal(1, db.ExecuteDataset("SELECT * FROM goods WHERE Name = ?", "table").Tables[0].Rows.Count);
			}
		}

		[Fact]
		public void ParseInputParameterEscapesForALiteral() {
			using (var db = ScratchDatabase.Open(scratch.Name, Database.DatabaseTypes.MYSQL))
				Assert.Equal(@"it''s a\\b", db.ParseInputParameter(@"it's a\b", false));
		}
	}
}
