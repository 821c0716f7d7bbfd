// Part of the MS SQL Server stand-in: the T-SQL expressions that MariaDB writes differently, read
// token by token so that they are found inside subqueries and function arguments too. TOP n
// becomes LIMIT n, CAST(x AS nvarchar) CAST(x AS CHAR), CONVERT(type, x[, style]) a CAST or a
// DATE_FORMAT, ISNUMERIC(x) a REGEXP test (digits with a sign, points and commas), '+' between
// strings CONCAT, and SET IDENTITY_INSERT goes.
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace MsSqlStandIn {
	internal static class TSqlRewriter {
		/// <summary>A token, or a parenthesised group when Children is set.</summary>
		private class Node {
			public string Lead = "", Text = "", CloseLead = "";
			public List<Node> Children;
			public bool Stringy;
			public string Upper => Children == null ? Text.ToUpperInvariant() : "";
			public override string ToString() => Lead + (Children == null ? Text : "(" + string.Concat(Children) + CloseLead + ")");
		}

		private static readonly Regex Token = new Regex(@"\G(\s*)(N?'(?:[^']|'')*'|\[[^\]]*\]|[\w.@#$]+|<=|>=|<>|!=|.)", RegexOptions.Singleline);
		private static readonly HashSet<string> Boundaries = new HashSet<string> {
			",", "=", "<", ">", "<=", ">=", "<>", "!=", ";", "SELECT", "FROM", "WHERE", "AND", "OR", "AS", "THEN", "ELSE", "WHEN",
			"END", "CASE", "ON", "JOIN", "IN", "NOT", "LIKE", "IS", "BY", "ORDER", "GROUP", "HAVING", "UNION", "SET", "VALUES",
			"INTO", "DISTINCT", "BETWEEN", "LEFT", "RIGHT", "INNER", "OUTER", "CROSS", "FULL",
		};
		private static readonly HashSet<string> StringFunctions = new HashSet<string> { "RIGHT", "LEFT", "LTRIM", "RTRIM", "REPLACE", "SUBSTRING", "UPPER", "LOWER", "CONCAT" };
		private static readonly HashSet<string> CharTypes = new HashSet<string> { "NVARCHAR", "VARCHAR", "NCHAR", "CHAR", "NTEXT", "TEXT" };
		private static readonly Dictionary<string, string> DateStyles = new Dictionary<string, string> {
			{ "20", "%Y-%m-%d %H:%i:%s" }, { "120", "%Y-%m-%d %H:%i:%s" }, { "23", "%Y-%m-%d" }, { "104", "%d.%m.%Y" },
			{ "103", "%d/%m/%Y" }, { "101", "%m/%d/%Y" }, { "112", "%Y%m%d" }, { "108", "%H:%i:%s" },
		};

		public static string Rewrite(string sql) {
			int position = 0;
			List<Node> statement = Parse(sql, ref position, out string tail);
			// SET IDENTITY_INSERT t ON|OFF goes: MariaDB takes the ids an INSERT gives as they are.
			for (int i = 0; i + 3 < statement.Count; i++)
				if (statement[i].Upper == "SET" && statement[i + 1].Upper == "IDENTITY_INSERT") statement.RemoveRange(i--, 4);
			Rewrite(statement, true);
			return string.Concat(statement) + tail;
		}

		private static List<Node> Parse(string sql, ref int position, out string closeLead) {
			var items = new List<Node>();
			closeLead = "";
			Match m;
			while ((m = Token.Match(sql, position)).Success && m.Length > 0) {
				position += m.Length;
				string lead = m.Groups[1].Value, text = m.Groups[2].Value;
				if (text == ")") { closeLead = lead; return items; }
				if (text == "(") items.Add(new Node { Lead = lead, Children = Parse(sql, ref position, out string close), CloseLead = close });
				else items.Add(new Node { Lead = lead, Text = text });
			}
			closeLead = sql.Substring(position);
			return items;
		}

		private static void Rewrite(List<Node> items, bool topLevel) {
			for (int i = 0; i < items.Count; i++) {
				if (items[i].Children == null) continue;
				Rewrite(items[i].Children, false);
				string function = i > 0 ? items[i - 1].Upper : "";
				if (function == "CAST") {
					RewriteCast(items[i].Children);
					items[i].Stringy = items[i].Children.Any(c => c.Text == "CHAR");
				} else if (function == "CONVERT") {
					items[i - 1] = Convert(items[i - 1].Lead, items[i].Children);
					items.RemoveAt(i--);
				} else if (function == "ISNUMERIC") {
					// SQL Server's ISNUMERIC also gives 1 for text such as '1e5' or a lone '$',
					// and 0 for NULL. This REGEXP test rejects both, and a NULL argument gives
					// NULL.
					items[i - 1] = new Node { Lead = items[i - 1].Lead, Text = "(" + string.Concat(items[i].Children).Trim() + " REGEXP '^[-+]?[0-9.,]*[0-9][0-9.,]*$')" };
					items.RemoveAt(i--);
				} else if (StringFunctions.Contains(function)) items[i].Stringy = true;
				else if (i == 0 || Boundaries.Contains(function) || !Regex.IsMatch(function, @"^\w"))
					items[i].Stringy = items[i].Children.Count == 1 && items[i].Children[0].Stringy;
			}
			RewriteTop(items, topLevel);
			RewriteConcatenation(items);
		}

		private static void RewriteCast(List<Node> args) {
			int type = args.FindIndex(n => n.Upper == "AS") + 1;
			// In SQL Server a CAST to nvarchar or varchar with no length keeps only 30 characters.
			// Here, CAST AS CHAR with no length keeps the whole value.
			if (type > 0 && type < args.Count && CharTypes.Contains(args[type].Upper)) args[type].Text = "CHAR";
		}

		/// <summary>CONVERT(type, expression[, style]) as MariaDB writes it.</summary>
		private static Node Convert(string lead, List<Node> args) {
			var parts = new List<List<Node>> { new List<Node>() };
			foreach (Node n in args) {
				if (n.Text == ",") parts.Add(new List<Node>());
				else parts.Last().Add(n);
			}
			string type = parts[0][0].Upper, expression = string.Concat(parts[1]).Trim();
			string length = parts[0].Count > 1 ? string.Concat(parts[0][1].Children).Trim() : null;
			if (!CharTypes.Contains(type)) {
				string target = type == "INT" || type == "BIGINT" || type == "SMALLINT" ? "SIGNED" : type == "FLOAT" || type == "REAL" ? "DOUBLE" : string.Concat(parts[0]).Trim();
				return new Node { Lead = lead, Text = "CAST(" + expression + " AS " + target + ")" };
			}
			// A style missing from DateStyles is not applied: the value is cast to plain text,
			// where SQL Server formats it by that style.
			string text = parts.Count > 2 && DateStyles.TryGetValue(string.Concat(parts[2]).Trim(), out string format)
				? "DATE_FORMAT(" + expression + ", '" + format + "')" : "CAST(" + expression + " AS CHAR)";
			return new Node { Lead = lead, Text = length == null ? text : "LEFT(" + text + ", " + length + ")", Stringy = true };
		}

		/// <summary>SELECT [DISTINCT] TOP n … becomes SELECT [DISTINCT] … LIMIT n, at the end of its own query.</summary>
		private static void RewriteTop(List<Node> items, bool topLevel) {
			for (int i = 0; i + 2 < items.Count; i++) {
				if (items[i].Upper != "SELECT") continue;
				int top = items[i + 1].Upper == "DISTINCT" ? i + 2 : i + 1;
				if (top + 1 >= items.Count || items[top].Upper != "TOP") continue;
				string count = items[top + 1].Children != null ? string.Concat(items[top + 1].Children).Trim() : items[top + 1].Text;
				items.RemoveRange(top, 2);
				int end = items.Count;
				if (topLevel) while (end > 0 && items[end - 1].Text == ";") end--;
				items.Insert(end, new Node { Lead = " ", Text = "LIMIT " + count });
				// Only the first SELECT TOP in a list becomes a LIMIT. A later one in the same
				// list, as after UNION, is left as it was.
				return;
			}
		}

		/// <summary>a + b + … where one of them is a string becomes CONCAT(a, b, …).</summary>
		private static void RewriteConcatenation(List<Node> items) {
			int start = 0;
			for (int i = 0; i <= items.Count; i++) {
				bool boundary = i == items.Count || Boundaries.Contains(items[i].Upper) && !(i + 1 < items.Count && items[i + 1].Children != null && StringFunctions.Contains(items[i].Upper));
				if (!boundary) continue;
				var operands = new List<List<Node>> { new List<Node>() };
				for (int j = start; j < i; j++) {
					if (items[j].Text == "+") operands.Add(new List<Node>());
					else operands.Last().Add(items[j]);
				}
				if (operands.Count > 1 && operands.Any(o => o.Count > 0 && IsString(o))) {
					var concat = new Node { Lead = items[start].Lead, Text = "CONCAT(" + string.Join(", ", operands.Select(o => string.Concat(o).Trim())) + ")", Stringy = true };
					items.RemoveRange(start, i - start);
					items.Insert(start, concat);
					i = start + 1;
				}
				start = i + 1;
			}
		}

		private static bool IsString(List<Node> operand) {
			Node last = operand.Last();
			return operand.Count <= 2 && (last.Stringy || last.Text.StartsWith("'") || last.Text.StartsWith("N'"));
		}
	}
}
