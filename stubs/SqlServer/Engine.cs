// Part of the SQL Server stand-in (see Program.cs): one database as a SQLite file, and the mapping of the
// few T-SQL forms that the program sends ([bracket] names, dbo., N'' strings, CLUSTERED/ROWGUIDCOL,
// WITH (index options), ON [PRIMARY], newid(), IF [NOT] EXISTS (... sys.objects ... OBJECT_ID(N'..')),
// statements of one batch without ";", date/uniqueidentifier literals given to INSERT, @@VERSION and
// sys.database_files, whose one file is the SQLite file), and binds sp_executesql's @parameters.

using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
	class Engine
	{
		static readonly Dictionary<string, Engine> Opened = new Dictionary<string, Engine>(StringComparer.OrdinalIgnoreCase);
		readonly SqliteConnection _cn;
		readonly string _path;
		Dictionary<string, object> _args;

		Engine(string path)
		{
			_path = path;
			_cn = new SqliteConnection("Data Source=" + path);
			_cn.Open();
			Exec("PRAGMA synchronous=OFF; PRAGMA busy_timeout=30000");
		}

		/// <summary>The database of that name, created as &lt;datadir&gt;/&lt;name&gt;.db on first use.</summary>
		public static Engine Open(string name)
		{
			if (name.Any(c => !char.IsLetterOrDigit(c) && c != '_' && c != '-'))
				throw new ArgumentException("Invalid database name.");
			lock (Opened)
			{
				Engine e;
				if (!Opened.TryGetValue(name, out e))
					Opened[name] = e = new Engine(Path.Combine(Program.DataDir, name + ".db"));
				return e;
			}
		}

		/// <summary>A command with the sp_executesql arguments that its text names, stored as INSERT stores literals.</summary>
		SqliteCommand Command(string sql)
		{
			var cmd = new SqliteCommand(sql, _cn);
			if (_args != null)
				foreach (Tok x in Tokenize(sql))
				{
					object v;
					if (x.K != K.Word || !_args.TryGetValue(x.V, out v) || cmd.Parameters.Contains(x.V)) continue;
					if (v is Guid) v = ((Guid)v).ToString("D").ToUpperInvariant();
					else if (v is DateTime) v = ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
					cmd.Parameters.Add(new SqliteParameter(x.V, v ?? DBNull.Value));
				}
			return cmd;
		}

		int Exec(string sql)
		{
			using (var cmd = Command(sql)) return cmd.ExecuteNonQuery();
		}

		/// <summary>
		/// Runs one batch, or with args the statement of sp_executesql, and returns its reply tokens. The first
		/// error ends the batch.
		/// </summary>
		public TdsWriter Run(string sql, Dictionary<string, object> args = null)
		{
			var w = new TdsWriter();
			int status = 0;
			if (args != null) w.DoneToken = 0xFF;
			lock (this)
			{
				bool skip = false;
				_args = args;
				try
				{
					foreach (List<Tok> stmt in Split(Tokenize(sql)))
					{
						List<Tok> t = Rewrite(stmt);
						if (skip) skip = false;
						else if (Is(t, 0, "IF")) skip = !Condition(t);
						else Execute(t, w);
					}
				}
				catch (Exception ex)
				{
					string msg = ex.Message.Replace("SQLite error\r\n", "");
					if (msg.StartsWith("no such table: "))
						w.Error(208, "Invalid object name '" + msg.Substring(15) + "'.");
					else
						w.Error(50000, msg);
					status = 0x02;
				}
				finally { _args = null; }
			}
			if (args == null) w.Done(status, 0, 0);
			else w.DoneProc(status);
			return w;
		}

		void Execute(List<Tok> t, TdsWriter w)
		{
			if (t.Count == 0) return;
			string verb = t[0].V.ToUpperInvariant();
			if (verb == "SELECT")
			{
				Select(Emit(t), w);
				return;
			}
			if (verb == "INSERT") NormalizeInsert(t);
			int n = Exec(Emit(t));
			bool dml = verb == "INSERT" || verb == "UPDATE" || verb == "DELETE";
			w.Done(dml ? 0x11 : 0x01, 0, dml ? n : 0);
		}

		void Select(string sql, TdsWriter w)
		{
			using (var cmd = Command(sql))
			using (var r = cmd.ExecuteReader())
			{
				int n = r.FieldCount;
				var names = new string[n];
				var decl = new string[n];
				var declared = new Type[n];
				for (int i = 0; i < n; i++)
				{
					names[i] = r.GetName(i);
					decl[i] = (r.GetDataTypeName(i) ?? "").ToLowerInvariant();
					declared[i] = r.GetFieldType(i);
				}
				var rows = new List<object[]>();
				while (r.Read())
				{
					var row = new object[n];
					for (int i = 0; i < n; i++) row[i] = r.IsDBNull(i) ? null : r.GetValue(i);
					rows.Add(row);
				}
				var types = new WireType[n];
				for (int i = 0; i < n; i++)
				{
					object first = rows.Select(x => x[i]).FirstOrDefault(x => x != null);
					types[i] = WireTypeOf(first != null ? first.GetType() : declared[i], decl[i]);
				}
				w.ColMetadata(names, types);
				foreach (object[] row in rows) w.Row(types, row);
				w.Done(0x11, 0xC1, rows.Count);
			}
		}

		static WireType WireTypeOf(Type t, string decl)
		{
			if (t == typeof(Guid)) return WireType.Guid;
			if (t == typeof(DateTime)) return WireType.DateTime;
			if (t == typeof(decimal)) return decl.Contains("money") ? WireType.Money : WireType.Float;
			if (t == typeof(long)) return decl.Length == 0 || decl.Contains("bigint") ? WireType.Int8 : WireType.Int4;
			if (t == typeof(int) || t == typeof(short) || t == typeof(byte)) return WireType.Int4;
			if (t == typeof(double) || t == typeof(float)) return WireType.Float;
			if (t == typeof(bool)) return WireType.Bit;
			if (t == typeof(byte[])) return WireType.VarBinary;
			return WireType.NVarChar;
		}

		/// <summary>IF [NOT] EXISTS (subquery): true when the next statement is to run.</summary>
		bool Condition(List<Tok> t)
		{
			int p = 1;
			bool not = Is(t, p, "NOT");
			if (not) p++;
			if (!Is(t, p, "EXISTS") || !Is(t, p + 1, "(") || Close(t, p + 1) != t.Count - 1)
				throw new NotSupportedException("Only IF [NOT] EXISTS (...) is supported by the SQL Server stand-in.");
			using (var cmd = Command("SELECT EXISTS " + Emit(t.GetRange(p + 1, t.Count - p - 1))))
				return (Convert.ToInt64(cmd.ExecuteScalar()) != 0) != not;
		}

		/// <summary>
		/// A string literal given to a datetime or uniqueidentifier column is stored in the form SQLite
		/// orders and reads back: yyyy-MM-dd HH:mm:ss.fff (read as the server's default mdy) and an upper-case GUID.
		/// </summary>
		void NormalizeInsert(List<Tok> t)
		{
			int p = Is(t, 1, "INTO") ? 2 : 1;
			string table = t[p].V;
			var columns = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			var order = new List<string>();
			using (var cmd = new SqliteCommand("PRAGMA table_info(" + Emit(t.GetRange(p, 1)) + ")", _cn))
			using (var r = cmd.ExecuteReader())
				while (r.Read())
				{
					order.Add(r.GetString(1));
					columns[r.GetString(1)] = r.GetString(2).ToLowerInvariant();
				}
			p++;
			if (Is(t, p, "("))
			{
				int end = Close(t, p);
				order = t.GetRange(p + 1, end - p - 1).Where(x => x.K != K.Op).Select(x => x.V).ToList();
				p = end + 1;
			}
			if (!Is(t, p, "VALUES")) return;
			for (p++; Is(t, p, "("); p = Close(t, p) + 2)
			{
				int col = 0;
				for (int i = p + 1; i < Close(t, p); i++)
				{
					if (Is(t, i, ",")) { col++; continue; }
					string type;
					if (t[i].K != K.Str || col >= order.Count || !columns.TryGetValue(order[col], out type)) continue;
					if (type.Contains("date") || type.Contains("time"))
					{
						DateTime d;
						if (!DateTime.TryParse(t[i].V, CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.AllowWhiteSpaces, out d))
							throw new FormatException("Conversion failed when converting date and/or time from character string.");
						t[i] = new Tok(K.Str, d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture));
					}
					else if (type.Contains("uniqueidentifier"))
					{
						Guid g;
						if (!Guid.TryParse(t[i].V, out g))
							throw new FormatException("Conversion failed when converting from a character string to uniqueidentifier.");
						t[i] = new Tok(K.Str, g.ToString("D").ToUpperInvariant());
					}
				}
				if (!Is(t, Close(t, p) + 1, ",")) break;
			}
		}

		// ---- tokens ----

		enum K { Word, Ident, Str, Num, Op, Raw }

		class Tok
		{
			public readonly K K;
			public readonly string V;
			public Tok(K k, string v) { K = k; V = v; }
		}

		const string NewId = "(upper(hex(randomblob(4)))||'-'||upper(hex(randomblob(2)))||'-'||upper(hex(randomblob(2)))"
			+ "||'-'||upper(hex(randomblob(2)))||'-'||upper(hex(randomblob(6))))";
		const string SysObjects = "(SELECT lower(name) AS object_id, name, "
			+ "CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE '' END AS type FROM sqlite_master)";
		const string Version = "('Microsoft SQL Server 11.0.2100 stand-in (SqlServerStandIn over SQLite ' || sqlite_version() || ')')";
		static readonly string[] Starts = { "CREATE", "DROP", "ALTER", "INSERT", "UPDATE", "DELETE", "SELECT", "IF" };

		static bool Is(List<Tok> t, int i, string v)
		{
			return i < t.Count && t[i].K != K.Str && string.Equals(t[i].V, v, StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>Index of the ")" that closes the "(" at i.</summary>
		static int Close(List<Tok> t, int i)
		{
			for (int depth = 0; i < t.Count; i++)
			{
				if (Is(t, i, "(")) depth++;
				else if (Is(t, i, ")") && --depth == 0) return i;
			}
			throw new FormatException("Incorrect syntax: unbalanced parentheses.");
		}

		static List<Tok> Tokenize(string s)
		{
			var t = new List<Tok>();
			int i = 0;
			while (i < s.Length)
			{
				char c = s[i];
				int j = i + 1;
				if (char.IsWhiteSpace(c)) { i++; continue; }
				if (c == '-' && j < s.Length && s[j] == '-') { while (i < s.Length && s[i] != '\n') i++; continue; }
				if (c == '/' && j < s.Length && s[j] == '*')
				{
					int e = s.IndexOf("*/", j + 1, StringComparison.Ordinal);
					i = e < 0 ? s.Length : e + 2;
					continue;
				}
				if ((c == 'N' || c == 'n') && j < s.Length && s[j] == '\'') { i++; c = '\''; j++; }
				if (c == '[' || c == '"' || c == '\'')
				{
					char q = c == '[' ? ']' : c;
					var sb = new StringBuilder();
					while (j < s.Length && !(s[j] == q && (j + 1 >= s.Length || s[j + 1] != q)))
					{
						if (s[j] == q) j++;
						sb.Append(s[j++]);
					}
					t.Add(new Tok(c == '\'' ? K.Str : K.Ident, sb.ToString()));
					i = j + 1;
					continue;
				}
				K k = K.Op;
				if (char.IsDigit(c) || (c == '.' && j < s.Length && char.IsDigit(s[j])))
				{
					k = K.Num;
					while (j < s.Length && (char.IsDigit(s[j]) || s[j] == '.')) j++;
				}
				else if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
				{
					k = K.Word;
					while (j < s.Length && (char.IsLetterOrDigit(s[j]) || s[j] == '_' || s[j] == '@' || s[j] == '#' || s[j] == '$')) j++;
				}
				else if (j < s.Length && "<>!".IndexOf(c) >= 0 && "=>".IndexOf(s[j]) >= 0) j++;
				t.Add(new Tok(k, s.Substring(i, j - i)));
				i = j;
			}
			return t;
		}

		/// <summary>Splits a batch at ";" and before each top-level statement keyword.</summary>
		static List<List<Tok>> Split(List<Tok> t)
		{
			var all = new List<List<Tok>>();
			var cur = new List<Tok>();
			int depth = 0;
			for (int i = 0; i < t.Count; i++)
			{
				if (Is(t, i, "(")) depth++;
				else if (Is(t, i, ")")) depth--;
				bool start = depth == 0 && t[i].K == K.Word && cur.Count > 0 && Starts.Contains(t[i].V.ToUpperInvariant())
					&& !(Is(t, i, "SELECT") && (Is(cur, 0, "INSERT") || Is(cur, 0, "CREATE") || Is(t, i - 1, "UNION") || Is(t, i - 1, "ALL")))
					&& !(Is(t, i, "IF") && (Is(t, i - 1, "TABLE") || Is(t, i - 1, "INDEX") || Is(t, i - 1, "VIEW")))
					&& !Is(t, i - 1, "ON") && !Is(t, i - 1, "FOR");
				if (start || (depth == 0 && Is(t, i, ";")))
				{
					if (cur.Count > 0) all.Add(cur);
					cur = new List<Tok>();
				}
				if (!Is(t, i, ";")) cur.Add(t[i]);
			}
			if (cur.Count > 0) all.Add(cur);
			return all;
		}

		/// <summary>Maps the T-SQL forms listed at the top of this file to SQLite's.</summary>
		List<Tok> Rewrite(List<Tok> t)
		{
			var o = new List<Tok>();
			for (int i = 0; i < t.Count; i++)
			{
				Tok x = t[i];
				if (x.K == K.Str || x.K == K.Num) { o.Add(x); continue; }
				string v = x.V.ToUpperInvariant();
				if (v == "DBO" && Is(t, i + 1, ".")) i++;
				else if (x.K == K.Word && (v == "ROWGUIDCOL" || v == "CLUSTERED" || v == "NONCLUSTERED")) { }
				else if (x.K == K.Word && v == "WITH" && Is(t, i + 1, "(")) i = Close(t, i + 1);
				else if (v == "ON" && Is(t, i + 1, "PRIMARY") && !Is(t, i + 2, "KEY")) i++;
				else if (v == "NEWID" && Is(t, i + 1, "(") && Is(t, i + 2, ")")) { o.Add(new Tok(K.Raw, NewId)); i += 2; }
				else if (v == "OBJECT_ID" && Is(t, i + 1, "(") && i + 3 < t.Count && t[i + 2].K == K.Str && Is(t, i + 3, ")"))
				{
					string name = t[i + 2].V.Split('.').Last().Trim('[', ']', '"');
					o.Add(new Tok(K.Str, name.ToLowerInvariant()));
					i += 3;
				}
				else if (v == "SYS" && Is(t, i + 1, ".") && Is(t, i + 2, "objects")) { o.Add(new Tok(K.Raw, SysObjects)); i += 2; }
				else if (v == "SYS" && Is(t, i + 1, ".") && Is(t, i + 2, "database_files"))
				{
					// size in 8 KB pages, as SQL Server counts it
					o.Add(new Tok(K.Raw, "(SELECT " + (new FileInfo(_path).Length + 8191) / 8192 + " AS size)"));
					i += 2;
				}
				else if (v == "@@VERSION") o.Add(new Tok(K.Raw, Version));
				else o.Add(x);
			}
			return o;
		}

		static string Emit(List<Tok> t)
		{
			return string.Join(" ", t.Select(x =>
				x.K == K.Str ? "'" + x.V.Replace("'", "''") + "'" :
				x.K == K.Ident ? "\"" + x.V.Replace("\"", "\"\"") + "\"" : x.V));
		}
	}
}
