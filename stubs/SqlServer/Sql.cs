// Part of the SQL Server stand-in: one client's database, and its T-SQL run on SQLite. A
// database folder's schema files are attached under their schema names; T-SQL that SQLite
// lacks is rewritten (TOP, ISNULL, LEFT, N'', three-part names) or served here (SET FMTONLY,
// SET NO_BROWSETABLE, ALTER TABLE ... ENABLE/DISABLE TRIGGER).
using System.Data;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public partial class Session {
	SqliteConnection db;
	string dbName;
	bool fmtOnly, browse, inTransaction;
	readonly HashSet<string> schemas = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

	string FindDatabase(string name) {
		foreach(string d in Directory.GetDirectories(options.Data))
			if(string.Equals(Path.GetFileName(d), name, StringComparison.OrdinalIgnoreCase)) return d;
		return null;
	}

	void OpenDatabase(string folder) {
		dbName = Path.GetFileName(folder);
		db = new SqliteConnection("Data Source=:memory:");
		db.Open();
		// This collation compares strings ordinally, so it is case- and accent-sensitive, whereas
		// SQL Server's Arabic_CS_AI ignores accents.
		db.CreateCollation("arabic_cs_ai", (a, b) => string.CompareOrdinal(a, b));
		db.CreateFunction("tsql_left", (string s, long n) => s?.Substring(0, (int)Math.Min(n, s.Length)));
		// serverproperty here answers only MachineName and gives null for any other property,
		// where SQL Server answers many.
		db.CreateFunction("serverproperty", (string p) => p.Equals("MachineName", StringComparison.OrdinalIgnoreCase) ? Environment.MachineName : null);
		Query("PRAGMA busy_timeout = 30000");
		foreach(string file in Directory.GetFiles(folder, "*.db")) Attach(file, Path.GetFileNameWithoutExtension(file));
		Query("ATTACH ':memory:' AS sys");
		Query("CREATE TABLE sys.databases(name TEXT, database_id INTEGER)");
	}

	void Attach(string file, string alias) {
		Query("ATTACH @f AS [" + alias + "]", "@f", file);
		schemas.Add(alias);
	}

	void CloseDatabase() {
		db?.Dispose();
		db = null;
	}

	void ResetConnection() {
		if(inTransaction) Transaction("ROLLBACK");
		fmtOnly = browse = false;
	}

	void Transaction(string verb) {
		try {
			Query(verb);
		} catch(SqliteException e) {
			if(verb != "ROLLBACK") throw new SqlError(3902, 16, e.Message);
		}
		inTransaction = verb == "BEGIN";
	}

	// ---- tokens and statements ----
	static readonly Regex Lexer = new Regex(@"\s+|--[^\n]*|/\*.*?\*/|[Nn]?'(?:[^']|'')*'|\[(?:[^\]]|\]\])*\]|""[^""]*""|@@?\w+|[A-Za-z_#][\w$#]*|\d+(?:\.\d+)?|<>|!=|<=|>=|.", RegexOptions.Singleline);

	static string Upper(string t) { return t.ToUpperInvariant(); }
	static bool Blank(string t) { return t.Length == 0 || char.IsWhiteSpace(t[0]) || t.StartsWith("--") || t.StartsWith("/*"); }
	static bool IsName(string t) { return t.Length > 0 && (char.IsLetter(t[0]) || t[0] == '_' || t[0] == '['); }
	static string Unquote(string t) { return t.StartsWith("[") ? t[1..^1].Replace("]]", "]") : t; }

	/// <summary>Splits a batch into statements at ';' and where a new statement starts without one.</summary>
	static List<List<string>> Split(string sql) {
		List<List<string>> all = new List<List<string>>();
		List<string> cur = new List<string>();
		int depth = 0;
		string first = null, prev = null;
		bool updateSet = false;
		foreach(Match m in Lexer.Matches(sql)) {
			string t = m.Value, u = Upper(t);
			if(t == "(") depth++;
			if(t == ")") depth--;
			bool start = false;
			if(depth == 0 && first != null) {
				if(t == ";") { all.Add(cur); cur = new List<string>(); first = prev = null; updateSet = false; continue; }
				switch(u) {
					case "SET": start = !(first == "UPDATE" && !updateSet); if(first == "UPDATE") updateSet = true; break;
					case "SELECT": start = prev != "UNION" && prev != "ALL" && prev != "EXCEPT" && prev != "INTERSECT" && prev != "(" && first != "INSERT" && first != "CREATE" && first != "WITH"; break;
					case "INSERT": case "UPDATE": case "DELETE": start = first != "CREATE"; break;
					case "ALTER": case "CREATE": case "DROP": case "DECLARE": case "EXEC": case "EXECUTE": case "BEGIN": case "COMMIT": case "ROLLBACK": start = true; break;
				}
			}
			if(start) { all.Add(cur); cur = new List<string>(); first = null; updateSet = false; }
			if(t == ";") continue;
			cur.Add(t);
			if(!Blank(t)) {
				if(first == null) first = u;
				prev = u;
			}
		}
		all.Add(cur);
		all.RemoveAll(s => s.All(Blank));
		return all;
	}

	/// <summary>Rewrites one T-SQL statement into SQLite's dialect.</summary>
	string Translate(List<string> tokens) {
		StringBuilder sb = new StringBuilder();
		Dictionary<int, string> limits = new Dictionary<int, string>();
		int depth = 0;
		string prev = null;
		for(int i = 0; i < tokens.Count; i++) {
			string t = tokens[i], u = Upper(t);
			int next = i + 1;
			while(next < tokens.Count && Blank(tokens[next])) next++;
			string following = next < tokens.Count ? tokens[next] : "";
			if(t == "(") depth++;
			if(t == ")") {
				if(limits.Remove(depth, out string l)) sb.Append(" LIMIT " + l + " ");
				depth--;
			}
			if(Blank(t)) { sb.Append(t); continue; }
			// Only a TOP followed by a plain number right after SELECT or DISTINCT becomes a
			// LIMIT; SQL Server also takes TOP (expression), which this leaves untranslated.
			if(u == "TOP" && (prev == "SELECT" || prev == "DISTINCT") && char.IsDigit(following[0])) {
				limits[depth] = following;
				i = next;
				continue;
			}
			if(following == "(" && u == "ISNULL") t = "ifnull";
			else if(following == "(" && u == "LEFT") t = "tsql_left";
			else if((t.StartsWith("N'") || t.StartsWith("n'"))) t = t[1..];
			else if(IsName(t) && prev != "." && following == ".") t = ThreePartName(tokens, i, out i);
			sb.Append(t);
			prev = u;
		}
		if(limits.Remove(0, out string last)) sb.Append(" LIMIT " + last);
		return sb.ToString();
	}

	/// <summary>
	/// db.schema.table naming another database becomes [db.schema].table, with that schema file
	/// attached under that name; a name of this database loses its first part.
	/// </summary>
	string ThreePartName(List<string> tokens, int i, out int end) {
		end = i;
		List<int> parts = new List<int> { i };
		int j = i + 1;
		while(parts.Count < 4 && j + 1 < tokens.Count && tokens[j] == "." && IsName(tokens[j + 1])) { parts.Add(j + 1); j += 2; }
		string first = Unquote(tokens[i]);
		if(parts.Count != 3 || schemas.Contains(first)) return tokens[i];
		end = parts[2];
		string schema = Unquote(tokens[parts[1]]);
		if(string.Equals(first, dbName, StringComparison.OrdinalIgnoreCase)) return "[" + schema + "]." + tokens[end];
		string folder = FindDatabase(first) ?? throw new SqlError(208, 16, "Invalid object name '" + first + "." + schema + "." + Unquote(tokens[end]) + "'.");
		string alias = Path.GetFileName(folder) + "." + schema;
		string file = Path.Combine(folder, schema + ".db");
		if(!schemas.Contains(alias)) {
			if(!File.Exists(file)) throw new SqlError(208, 16, "Invalid object name '" + alias + "." + Unquote(tokens[end]) + "'.");
			Attach(file, alias);
		}
		return "[" + alias + "]." + tokens[end];
	}

	// ---- execution ----
	/// <summary>Runs a batch; results and row counts go out with done tokens of the given kind.</summary>
	void Execute(string sql, Dictionary<string, object> parameters, byte doneToken) {
		foreach(List<string> statement in Split(sql)) {
			List<string> words = statement.Where(t => !Blank(t)).ToList();
			string first = Upper(words[0]);
			if(first == "SET") {
				string option = Upper(words[1]);
				bool on = words.Count > 2 && Upper(words[2]) == "ON";
				// Every SET option is answered with a done token, but only FMTONLY and
				// NO_BROWSETABLE change anything here; SQL Server applies the others too, NOCOUNT
				// for one.
				if(option == "FMTONLY") fmtOnly = on;
				if(option == "NO_BROWSETABLE") browse = on;
				Done(doneToken, 1, 0, 0);
			} else if(first == "ALTER" && words.Count >= 6 && Upper(words[^2]) == "TRIGGER" && (Upper(words[^3]) == "ENABLE" || Upper(words[^3]) == "DISABLE")) {
				SetTrigger(words.GetRange(2, words.Count - 5), Unquote(words[^1]), Upper(words[^3]) == "ENABLE");
				Done(doneToken, 1, 0, 0);
			} else if(fmtOnly && first != "SELECT") {
				Done(doneToken, 1, 0, 0);
			} else {
				// sys.databases here has only name and database_id, refilled from the data
				// folder's subfolders in ordinal order, whereas SQL Server's view has many more
				// columns.
				if(sql.Contains("sys.databases", StringComparison.OrdinalIgnoreCase)) ListDatabases();
				RunStatement(Translate(statement), parameters, doneToken);
			}
		}
	}

	void RunStatement(string sql, Dictionary<string, object> parameters, byte doneToken) {
		using SqliteCommand cmd = db.CreateCommand();
		cmd.CommandText = sql;
		foreach(KeyValuePair<string, object> p in parameters) {
			if(!Regex.IsMatch(sql, Regex.Escape(p.Key) + @"\b", RegexOptions.IgnoreCase)) continue;
			object v = p.Value is decimal d ? (double)d : p.Value;
			cmd.Parameters.AddWithValue(p.Key, v);
		}
		try {
			using SqliteDataReader r = cmd.ExecuteReader();
			if(r.FieldCount == 0) {
				Done(doneToken, 0x11, 0xC5, r.RecordsAffected);
				return;
			}
			List<object[]> rows = new List<object[]>();
			while(!fmtOnly && r.Read()) {
				object[] row = new object[r.FieldCount];
				r.GetValues(row);
				rows.Add(row);
			}
			List<Column> columns = Describe(r, rows);
			List<string[]> tables = browse ? BaseTables(r, columns) : null;
			WriteColumns(columns, tables);
			foreach(object[] row in rows) WriteRow(columns, row);
			Done(doneToken, 0x11, 0xC1, rows.Count);
		} catch(SqliteException e) {
			// Only a missing table maps to SQL Server's number 208; every other SQLite failure
			// goes out as 50000, where SQL Server would send a specific error number.
			throw new SqlError(e.SqliteErrorCode == 1 && e.Message.Contains("no such table") ? 208 : 50000, 16, e.Message);
		}
	}

	static List<Column> Describe(SqliteDataReader r, List<object[]> rows) {
		List<Column> columns = new List<Column>();
		for(int i = 0; i < r.FieldCount; i++) {
			string decl = "";
			try { decl = r.GetDataTypeName(i).ToUpperInvariant(); } catch(Exception) { }
			IEnumerable<object> values = rows.Select(row => row[i]).Where(v => !(v is DBNull));
			Column c = new Column { Name = r.GetName(i), Type = 0xE7, Length = 8000 };
			bool wide = values.Any(v => v is long l && (l > int.MaxValue || l < int.MinValue));
			// Result columns go out only as int, bigint, float, nvarchar or varbinary, picked from
			// the declared SQLite type and the values, so date columns arrive as nvarchar text
			// where SQL Server would send a date or datetime type.
			if(decl.Contains("INT") && !decl.Contains("POINT")) { c.Type = 0x26; c.Length = decl.Contains("BIG") || wide ? 8 : 4; }
			else if(decl.Contains("CHAR") || decl.Contains("TEXT") || decl.Contains("CLOB") || decl.Contains("DATE")) { }
			else if(decl.Contains("REAL") || decl.Contains("FLOA") || decl.Contains("DOUB") || decl.Contains("NUM") || decl.Contains("DEC")) { c.Type = 0x6D; c.Length = 8; }
			else if(decl.Contains("BLOB") && values.All(v => v is byte[])) { c.Type = 0xA5; }
			else if(values.Any() && values.All(v => v is long)) { c.Type = 0x26; c.Length = wide ? 8 : 4; }
			else if(values.Any() && values.All(v => v is long || v is double)) { c.Type = 0x6D; c.Length = 8; }
			if(c.Type == 0xE7) {
				for(int k = 0; k < rows.Count; k++) if(rows[k][i] is byte[] b) rows[k][i] = Encoding.UTF8.GetString(b);
				if(values.Any(v => v.ToString().Length > 4000)) c.Length = 0xFFFF;
			}
			columns.Add(c);
		}
		return columns;
	}

	/// <summary>Browse mode: each column's base table and whether it is part of that table's key.</summary>
	List<string[]> BaseTables(SqliteDataReader r, List<Column> columns) {
		List<string[]> tables = new List<string[]>();
		DataTable schema = r.GetSchemaTable();
		for(int i = 0; i < columns.Count; i++) {
			DataRow row = schema.Rows[i];
			string table = row["BaseTableName"] as string;
			if(string.IsNullOrEmpty(table)) continue;
			string catalog = row["BaseCatalogName"] as string;
			string[] name = string.IsNullOrEmpty(catalog) || catalog == "main" ? new[] { table } : new[] { catalog, table };
			int n = tables.FindIndex(t => t.SequenceEqual(name));
			if(n < 0) { tables.Add(name); n = tables.Count - 1; }
			columns[i].TableNum = (byte)(n + 1);
			columns[i].Key = (long)Query("SELECT count(*) FROM pragma_table_info(@t, @s) WHERE pk > 0 AND name = @c", "@t", table, "@s", catalog, "@c", row["BaseColumnName"]) > 0;
			columns[i].BaseName = row["BaseColumnName"] as string;
		}
		return tables;
	}

	void ListDatabases() {
		Query("DELETE FROM sys.databases");
		int id = 1;
		foreach(string d in Directory.GetDirectories(options.Data).OrderBy(d => d, StringComparer.Ordinal))
			Query("INSERT INTO sys.databases VALUES (@n, @i)", "@n", Path.GetFileName(d), "@i", id++);
	}

	/// <summary>
	/// DISABLE keeps the trigger's SQL in the schema's __disabled_triggers table and drops the
	/// trigger, so it stops firing; ENABLE creates it again from there.
	/// </summary>
	void SetTrigger(List<string> tableName, string trigger, bool enable) {
		List<string> parts = tableName.Where(t => t != ".").Select(Unquote).ToList();
		string table = parts[^1];
		string schema = parts.Count > 1 ? parts[^2] : schemas.FirstOrDefault(s => (long)Query("SELECT count(*) FROM [" + s + "].sqlite_master WHERE type = 'table' AND name = @t", "@t", table) > 0);
		if(schema == null || !schemas.Contains(schema)) throw new SqlError(4902, 16, "Cannot find the object \"" + string.Join(".", parts) + "\" because it does not exist or you do not have permissions.");
		bool all = Upper(trigger) == "ALL";
		string q = "[" + schema + "]";
		Query("CREATE TABLE IF NOT EXISTS " + q + ".__disabled_triggers(name TEXT PRIMARY KEY, tbl TEXT, sql TEXT)");
		string from = enable ? q + ".__disabled_triggers WHERE tbl = @t" : q + ".sqlite_master WHERE type = 'trigger' AND tbl_name = @t";
		List<string[]> found = new List<string[]>();
		using(SqliteCommand c = db.CreateCommand()) {
			c.CommandText = "SELECT name, sql FROM " + from + (all ? "" : " AND name = @n");
			c.Parameters.AddWithValue("@t", table);
			c.Parameters.AddWithValue("@n", trigger);
			using SqliteDataReader r = c.ExecuteReader();
			while(r.Read()) found.Add(new[] { r.GetString(0), r.GetString(1) });
		}
		bool alreadyEnabled = enable && (long)Query("SELECT count(*) FROM " + q + ".sqlite_master WHERE type = 'trigger' AND name = @n", "@n", trigger) > 0;
		if(found.Count == 0 && !all && !alreadyEnabled)
			throw new SqlError(1088, 16, "Cannot find the object \"" + trigger + "\" because it does not exist or you do not have permissions.");
		foreach(string[] t in found) {
			if(enable) {
				Query(Regex.Replace(t[1], @"^\s*CREATE\s+TRIGGER\s+", "CREATE TRIGGER " + q + ".", RegexOptions.IgnoreCase));
				Query("DELETE FROM " + q + ".__disabled_triggers WHERE name = @n", "@n", t[0]);
			} else {
				Query("INSERT OR REPLACE INTO " + q + ".__disabled_triggers VALUES (@n, @t, @s)", "@n", t[0], "@t", table, "@s", t[1]);
				Query("DROP TRIGGER " + q + ".[" + t[0] + "]");
			}
		}
	}

	/// <summary>Runs SQL with parameters given as name, value pairs; returns the first value.</summary>
	object Query(string sql, params object[] parameters) {
		using SqliteCommand c = db.CreateCommand();
		c.CommandText = sql;
		for(int i = 0; i < parameters.Length; i += 2) c.Parameters.AddWithValue((string)parameters[i], parameters[i + 1]);
		return c.ExecuteScalar();
	}
}
