// Stand-in for MS SQL Server, which can't be had here. It takes an SqlClient connection string,
// connects to MariaDB in sql_mode MSSQL (so [brackets] work) and rewrites only what MariaDB
// lacks or reads differently: TOP n, two-argument ISNULL, LEN, CHARINDEX, ISNUMERIC, GETDATE(),
// IDENTITY(1,1), the collation of CREATE DATABASE, CREATE TABLE as SQL Server scripts it ([int]
// types, CLUSTERED keys and their WITH/ON [PRIMARY] options), the [dbo] schema, IF OBJECT_ID(…) IS
// NULL CREATE TABLE and IF NOT EXISTS(SELECT * FROM sysobjects …) CREATE TABLE, CHAR longer than
// 255 in CREATE TABLE, the tables of sys.objects, CAST/CONVERT to text and '+' between strings
// (TSqlRewriter).
// Backslashes in strings and parameter values are plain characters, as in T-SQL. Telbebex.Data.Database uses it when TELBEBEX_MSSQL_STANDIN names
// "MsSqlStandIn.StandInConnection, MsSqlStandIn".
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Text;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace MsSqlStandIn {
	public class StandInConnection : DbConnection {
		private readonly MySqlConnection inner;

		public StandInConnection(string sqlClientConnectionString) {
			var sql = new SqlConnectionStringBuilder(sqlClientConnectionString);
			string host = sql.DataSource;
			uint port = 3306;
			int comma = host.LastIndexOfAny(new[] { ',', ':' });
			if (comma > 0) { port = uint.Parse(host.Substring(comma + 1)); host = host.Substring(0, comma); }
			var my = new MySqlConnectionStringBuilder {
				Server = host, Port = port, UserID = sql.UserID, Password = sql.Password,
				CharacterSet = "utf8mb4", AllowUserVariables = true, NoBackslashEscapes = true,
			};
			if (!string.IsNullOrEmpty(sql.InitialCatalog)) my.Database = sql.InitialCatalog;
			inner = new MySqlConnection(my.ConnectionString);
		}

		public override string ConnectionString { get => inner.ConnectionString; set => throw new NotSupportedException(); }
		public override string Database => inner.Database;
		public override string DataSource => inner.DataSource;
		public override string ServerVersion => inner.ServerVersion;
		public override ConnectionState State => inner.State;
		public override void ChangeDatabase(string databaseName) => inner.ChangeDatabase(databaseName);
		public override void Close() => inner.Close();

		public override void Open() {
			inner.Open();
			using (var mode = new MySqlCommand("SET sql_mode = 'MSSQL,NO_BACKSLASH_ESCAPES'", inner)) mode.ExecuteNonQuery();
		}

		protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => inner.BeginTransaction(isolationLevel);
		protected override DbCommand CreateDbCommand() => new StandInCommand(inner.CreateCommand(), this);

		protected override void Dispose(bool disposing) {
			if (disposing) inner.Dispose();
			base.Dispose(disposing);
		}

		private static readonly Regex Len = new Regex(@"\bLEN\s*\(", RegexOptions.IgnoreCase);
		private static readonly Regex GetDate = new Regex(@"\bGETDATE\s*\(\s*\)", RegexOptions.IgnoreCase);
		private static readonly Regex Identity = new Regex(@"\bIDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", RegexOptions.IgnoreCase);
		private static readonly Regex CreateDatabase = new Regex(@"^(\s*CREATE\s+DATABASE\s+\S+)\s+COLLATE\s+\w+", RegexOptions.IgnoreCase);
		private static readonly Regex IsNull = new Regex(@"\bISNULL\s*\(", RegexOptions.IgnoreCase);
		private static readonly Regex CreateTable = new Regex(@"^\s*CREATE\s+TABLE\b", RegexOptions.IgnoreCase);
		private static readonly Regex KeyOptions = new Regex(@"\s+(NON)?CLUSTERED\b|\s+WITH\s*\([^()]*\)|\s+ON\s+\[PRIMARY\]", RegexOptions.IgnoreCase);
		private static readonly Regex UnseparatedConstraint = new Regex(@"(?<![,\s])\s+(CONSTRAINT\s)", RegexOptions.IgnoreCase);
		private static readonly Regex SysObjects = new Regex(@"\bsys\.objects\b", RegexOptions.IgnoreCase);
		private static readonly Regex CharIndex = new Regex(@"\bCHARINDEX\s*\(", RegexOptions.IgnoreCase);
		private static readonly Regex CreateIfMissing = new Regex(@"^\s*IF\s+OBJECT_ID\s*\(\s*N?'\w+'\s*,\s*'U'\s*\)\s+IS\s+NULL\s+CREATE\s+TABLE\b", RegexOptions.IgnoreCase);
		private static readonly Regex CreateIfNotExists = new Regex(@"^\s*IF\s+NOT\s+EXISTS\s*\(\s*SELECT\s*\*\s*FROM\s+sysobjects\s+WHERE\s+name\s*=\s*N?'\w+'\s+AND\s+xtype\s*=\s*'U'\s*\)\s*CREATE\s+TABLE\b", RegexOptions.IgnoreCase);
		private static readonly Regex LongChar = new Regex(@"\bn?char\s*\(\s*(\d+)\s*\)", RegexOptions.IgnoreCase);
		private static readonly Regex Schema = new Regex(@"\[dbo\]\.|\s+ON\s+\[PRIMARY\]", RegexOptions.IgnoreCase);
		private static readonly Regex BracketedType = new Regex(@"(?<=\]\s*)\[(int|bigint|smallint|tinyint|bit|float|real|decimal|numeric|money|datetime|smalldatetime|date|nvarchar|varchar|nchar|char|ntext|text)\]", RegexOptions.IgnoreCase);
		private static readonly Regex PrimaryKey = new Regex(@"^[^,]*PRIMARY\s+KEY", RegexOptions.IgnoreCase);

		/// <summary>T-SQL as MariaDB in MSSQL mode takes it.</summary>
		public static string Rewrite(string sql) {
			sql = CreateDatabase.Replace(sql, "$1");
			sql = CreateIfMissing.Replace(sql, "CREATE TABLE IF NOT EXISTS");
			sql = CreateIfNotExists.Replace(sql, "CREATE TABLE IF NOT EXISTS");
			sql = Schema.Replace(sql, "");
			sql = BracketedType.Replace(sql, m => { string type = m.Groups[1].Value.ToLowerInvariant(); return type == "smalldatetime" ? "DATETIME" : type == "float" ? "DOUBLE" : type; });
			// MariaDB's counter column must be a key: one that is not the primary key is made it.
			sql = Identity.Replace(sql, m => PrimaryKey.IsMatch(sql.Substring(m.Index + m.Length)) ? "AUTO_INCREMENT" : "AUTO_INCREMENT KEY");
			sql = CharIndex.Replace(sql, "LOCATE(");
			sql = GetDate.Replace(sql, "NOW()");
			sql = Len.Replace(sql, "CHAR_LENGTH(");
			sql = RewriteIsNull(sql);
			if (CreateTable.IsMatch(sql)) {
				sql = UnseparatedConstraint.Replace(KeyOptions.Replace(sql, ""), ", $1");
				// MariaDB's CHAR holds at most 255 characters; a longer one is a VARCHAR.
				sql = LongChar.Replace(sql, m => int.Parse(m.Groups[1].Value) > 255 ? "VARCHAR(" + m.Groups[1].Value + ")" : m.Value);
			}
			sql = SysObjects.Replace(sql, "(SELECT 1 AS Object_ID, 'U' AS Type, TABLE_NAME AS Name FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE()) sys_objects");
			return TSqlRewriter.Rewrite(sql);
		}

		/// <summary>ISNULL(a, b) with two arguments becomes IFNULL(a, b); MariaDB's ISNULL takes one.</summary>
		private static string RewriteIsNull(string sql) {
			var result = new StringBuilder(sql);
			foreach (Match m in IsNull.Matches(sql)) {
				int depth = 0;
				for (int i = m.Index + m.Length; i < sql.Length; i++) {
					char c = sql[i];
					if (c == '(') depth++;
					else if (c == ')') { if (depth-- == 0) break; }
					else if (c == ',' && depth == 0) { result[m.Index] = 'I'; result[m.Index + 1] = 'F'; break; }
				}
			}
			return result.ToString();
		}
	}

	internal class StandInCommand : DbCommand {
		private readonly MySqlCommand inner;
		private DbConnection connection;

		public StandInCommand(MySqlCommand inner, DbConnection connection) {
			this.inner = inner;
			this.connection = connection;
		}

		public override string CommandText { get; set; }
		public override int CommandTimeout { get => inner.CommandTimeout; set => inner.CommandTimeout = value; }
		public override CommandType CommandType { get => inner.CommandType; set => inner.CommandType = value; }
		public override bool DesignTimeVisible { get; set; }
		public override UpdateRowSource UpdatedRowSource { get => inner.UpdatedRowSource; set => inner.UpdatedRowSource = value; }
		protected override DbConnection DbConnection { get => connection; set => connection = value; }
		protected override DbParameterCollection DbParameterCollection => inner.Parameters;
		protected override DbTransaction DbTransaction { get => inner.Transaction; set => inner.Transaction = (MySqlTransaction)value; }

		private MySqlCommand Prepared() {
			inner.CommandText = StandInConnection.Rewrite(CommandText);
			return inner;
		}

		public override void Cancel() => inner.Cancel();
		public override void Prepare() { }
		protected override DbParameter CreateDbParameter() => inner.CreateParameter();
		protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => Prepared().ExecuteReader(behavior);
		public override int ExecuteNonQuery() => Prepared().ExecuteNonQuery();
		public override object ExecuteScalar() => Prepared().ExecuteScalar();

		protected override void Dispose(bool disposing) {
			if (disposing) inner.Dispose();
			base.Dispose(disposing);
		}
	}
}
