using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Text;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace Telbebex.Data {
	/// <summary>
	/// The warehouse database. Runs SQL with positional '?' parameters on MS SQL Server
	/// (SqlClient), MySQL (MySqlConnector) or Access (OleDb). The product writes its SQL in the
	/// T-SQL/Access dialect; on MySQL, [brackets] and TOP n are turned into MySQL's forms.
	/// A statement that starts with "Direct" and a space or line break is run as written, without that keyword.
	/// </summary>
	public class Database : IDisposable {
		public enum DatabaseTypes {
			ACCESS = 0, Oledb = 0, INTERNAL = 0,
			MSSQL = 1, MsSql = 1, MSSQLSERVER = 1, dbMSSQL = 1, SQL = 1,
			MYSQL = 2, MySQL = 2, dbMySQL = 2,
		}

		/// <summary>
		/// Environment variable that points MS SQL Server connections at a stand-in: the
		/// assembly-qualified name of a DbConnection type that takes the SqlClient connection string.
		/// </summary>
		public const string MSSQLStandInVariable = "TELBEBEX_MSSQL_STANDIN";

		private DbConnection connection;

		public string ServerName { get; }
		public string UserName { get; }
		public string UserPassword { get; }
		public string DatabaseName { get; }
		public DatabaseTypes DatabaseType { get; }

		public Database(string serverName, string userName, string userPassword, string databaseName, DatabaseTypes databaseType) {
			ServerName = serverName;
			UserName = userName;
			UserPassword = userPassword;
			DatabaseName = databaseName;
			DatabaseType = databaseType;
		}

		public DbConnection Connection {
			get {
				if (connection == null) connection = CreateConnection();
				if (connection.State != ConnectionState.Open) connection.Open();
				return connection;
			}
		}

		private DbConnection CreateConnection() {
			switch (DatabaseType) {
				case DatabaseTypes.MYSQL:
					var my = new MySqlConnectionStringBuilder { UserID = UserName ?? "", Password = UserPassword ?? "", CharacterSet = "utf8mb4", AllowUserVariables = true };
					SetServer(ServerName, (host, port) => { my.Server = host; if (port > 0) my.Port = (uint)port; });
					if (!string.IsNullOrEmpty(DatabaseName)) my.Database = DatabaseName;
					return new MySqlConnection(my.ConnectionString);
				case DatabaseTypes.MSSQL:
					var sql = new SqlConnectionStringBuilder { DataSource = ServerName ?? "", UserID = UserName ?? "", Password = UserPassword ?? "" };
					if (!string.IsNullOrEmpty(DatabaseName)) sql.InitialCatalog = DatabaseName;
					string standIn = Environment.GetEnvironmentVariable(MSSQLStandInVariable);
					if (!string.IsNullOrEmpty(standIn))
						return (DbConnection)Activator.CreateInstance(Type.GetType(standIn, true), sql.ConnectionString);
					return new SqlConnection(sql.ConnectionString);
				default:
					return new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + DatabaseName + ";User Id=" + UserName + ";Password=" + UserPassword);
			}
		}

		private static void SetServer(string server, Action<string, int> set) {
			string host = string.IsNullOrEmpty(server) ? "localhost" : server;
			int port = 0, colon = host.LastIndexOfAny(new[] { ':', ',' });
			if (colon > 0 && int.TryParse(host.Substring(colon + 1), out port)) host = host.Substring(0, colon);
			set(host, port);
		}

		public DbCommand CreateCommand(string sql, object[] parameters) {
			bool direct = sql.Length > 6 && sql.StartsWith("Direct", StringComparison.OrdinalIgnoreCase) && char.IsWhiteSpace(sql[6]);
			if (direct) sql = sql.Substring(7);
			else if (DatabaseType == DatabaseTypes.MYSQL) sql = ToMySql(sql);
			var command = Connection.CreateCommand();
			if (DatabaseType == DatabaseTypes.MSSQL) sql = NameParameters(sql);
			command.CommandText = sql;
			int index = 0;
			foreach (var value in parameters ?? new object[0]) {
				var parameter = command.CreateParameter();
				parameter.ParameterName = DatabaseType == DatabaseTypes.MSSQL ? "@p" + index : "p" + index;
				parameter.Value = value ?? DBNull.Value;
				command.Parameters.Add(parameter);
				index++;
			}
			return command;
		}

		/// <summary>Turns each '?' outside quotes into @p0, @p1 … for SqlClient.</summary>
		private static string NameParameters(string sql) {
			var result = new StringBuilder();
			int index = 0;
			char quote = '\0';
			foreach (char c in sql) {
				if (quote != '\0') { if (c == quote) quote = '\0'; result.Append(c); }
				else if (c == '\'' || c == '"') { quote = c; result.Append(c); }
				else if (c == '?') result.Append("@p").Append(index++);
				else result.Append(c);
			}
			return result.ToString();
		}

		private static readonly Regex Brackets = new Regex(@"'(?:[^']|'')*'|\[([^\]\r\n]+)\]");
		private static readonly Regex Top = new Regex(@"^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?\s", RegexOptions.IgnoreCase);

		/// <summary>[name] becomes `name`, and SELECT TOP n … becomes SELECT … LIMIT n.</summary>
		public static string ToMySql(string sql) {
			sql = Brackets.Replace(sql, m => m.Groups[1].Success ? "`" + m.Groups[1].Value + "`" : m.Value);
			var top = Top.Match(sql);
			if (top.Success)
				sql = top.Groups[1].Value + sql.Substring(top.Length).TrimEnd().TrimEnd(';') + " LIMIT " + top.Groups[2].Value;
			return sql;
		}

		public DataSet ExecuteDataset(string sql, params object[] parameters) => ExecuteDataset(sql, "Table", parameters);

		/// <summary>
		/// The rows in a table of that name. A statement with '?' marks takes the text as its
		/// parameter instead.
		/// </summary>
		public DataSet ExecuteDataset(string sql, string tableName) =>
			NameParameters(sql) != sql ? ExecuteDataset(sql, "Table", new object[] { tableName }) : ExecuteDataset(sql, tableName, new object[0]);

		private DataSet ExecuteDataset(string sql, string tableName, object[] parameters) {
			var result = new DataSet();
			FillDataset(sql, result, new[] { tableName }, parameters);
			return result;
		}

		public void FillDataset(string sql, DataSet dataSet, string[] tableNames, params object[] parameters) {
			using (var command = CreateCommand(sql, parameters))
			using (var reader = command.ExecuteReader()) {
				int index = 0;
				do {
					string name = tableNames != null && index < tableNames.Length ? tableNames[index] : "Table" + (index == 0 ? "" : index.ToString());
					var table = dataSet.Tables.Contains(name) ? dataSet.Tables[name] : dataSet.Tables.Add(name);
					table.Load(reader, LoadOption.OverwriteChanges);
					index++;
				} while (!reader.IsClosed && reader.NextResult());
			}
		}

		public object ExecuteScalar(string sql, params object[] parameters) {
			using (var command = CreateCommand(sql, parameters))
				return command.ExecuteScalar();
		}

		public int ExecuteNonQuery(string sql, params object[] parameters) {
			using (var command = CreateCommand(sql, parameters))
				return command.ExecuteNonQuery();
		}

		/// <summary>The ID of the row last inserted into a table (its highest ID).</summary>
		public int Identity(string table) => Convert.ToInt32(ExecuteScalar("SELECT MAX(ID) FROM " + table));

		/// <summary>Runs one statement of a script; a statement with nothing but blanks is skipped.</summary>
		public int ExecuteNonQuerySpecial(string sql, params object[] parameters) {
			if (string.IsNullOrWhiteSpace(sql)) return 0;
			return ExecuteNonQuery(sql, parameters);
		}

		/// <summary>The reader keeps the connection; close it before the next command.</summary>
		public IDataReader ExecuteReader(string sql, params object[] parameters) {
			using (var command = CreateCommand(sql, parameters))
				return command.ExecuteReader();
		}

		/// <summary>
		/// Makes a value safe to paste into a quoted SQL literal: quotes are doubled, and on MySQL
		/// backslashes too. With addQuotes the literal's quotes are added.
		/// </summary>
		public string ParseInputParameter(string value, bool addQuotes) {
			string result = (value ?? string.Empty).Replace("'", "''");
			if (DatabaseType == DatabaseTypes.MYSQL) result = result.Replace("\\", "\\\\");
			return addQuotes ? "'" + result + "'" : result;
		}

		/// <summary>Writes a line into the database's ApplicationLog table.</summary>
		public void ApplicationLog(string message, int userID, string messageSource = "") {
			ExecuteNonQuery("INSERT INTO ApplicationLog (UserID, MessageDate, Message, MessageSource) VALUES (?, ?, ?, ?)",
				userID, DateTime.Now, message, messageSource);
		}

		public void Dispose() {
			connection?.Dispose();
			connection = null;
		}
	}

	/// <summary>What the new-database routine needs to know.</summary>
	public class DatabaseInfo {
		public string ServerName { get; set; }
		public string UserName { get; set; }
		public string UserPassword { get; set; }
		public string DatabaseName { get; set; }
		public Common.CommonModule.TDBAccessType DatabaseType { get; set; }
	}
}
