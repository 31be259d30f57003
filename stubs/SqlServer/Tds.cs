// Part of the SQL Server stand-in: the TDS side of one client connection (pre-login, login,
// SQL batches, sp_executesql calls, transaction requests) and the tokens sent back.
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

/// <summary>A SQL Server error sent back to the client as an ERROR token.</summary>
public class SqlError : Exception {
	public int Number; public byte Class;
	public SqlError(int number, byte cls, string message) : base(message) { Number = number; Class = cls; }
}

public class Column {
	public string Name;
	public byte Type;        // 0x26 INTN, 0x6D FLTN, 0xE7 NVARCHAR, 0xA5 VARBINARY
	public int Length;       // 4 or 8 for numbers, 0xFFFF for nvarchar(max)
	public byte TableNum;    // browse mode: 1-based table, 0 for an expression
	public bool Key;
	public string BaseName;
}

public partial class Session {
	static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
	readonly TcpClient client;
	readonly NetworkStream net;
	readonly Options options;
	MemoryStream output = new MemoryStream();
	int packetSize = 4096;

	public Session(TcpClient client, Options options) {
		this.client = client;
		this.options = options;
		net = client.GetStream();
	}

	public void Run() {
		try {
			while(true) {
				byte type; bool reset;
				byte[] msg = ReadMessage(out type, out reset);
				if(msg == null) break;
				if(reset) ResetConnection();
				switch(type) {
					case 0x12: PreLogin(); break;
					case 0x10: if(!Login(msg)) return; break;
					case 0x01: Batch(Encoding.Unicode.GetString(msg[SkipHeaders(msg)..])); break;
					case 0x03: Rpc(msg); break;
					case 0x0E: TransactionRequest(msg); break;
					case 0x06: Done(0xFD, 0x20, 0, 0); break;
					// Request types other than these six throw, and Run then ends the connection,
					// whereas SQL Server also takes requests such as bulk load.
					default: throw new InvalidDataException("packet type " + type);
				}
				Flush();
			}
		} catch(IOException) {
		} catch(Exception e) {
			Console.Error.WriteLine(e);
		} finally {
			CloseDatabase();
			client.Close();
		}
	}

	byte[] ReadMessage(out byte type, out bool reset) {
		MemoryStream m = new MemoryStream();
		byte[] h = new byte[8];
		type = 0; reset = false;
		while(true) {
			if(!ReadFull(h, 8)) return null;
			type = h[0];
			reset |= (h[1] & 0x18) != 0;
			int len = (h[2] << 8 | h[3]) - 8;
			byte[] body = new byte[len];
			if(!ReadFull(body, len)) return null;
			m.Write(body, 0, len);
			if((h[1] & 1) != 0) return m.ToArray();
		}
	}

	bool ReadFull(byte[] b, int n) {
		int got = 0;
		while(got < n) {
			int r = net.Read(b, got, n - got);
			if(r == 0) return false;
			got += r;
		}
		return true;
	}

	void Flush() {
		byte[] all = output.ToArray();
		output = new MemoryStream();
		int max = packetSize - 8, pos = 0, id = 1;
		do {
			int n = Math.Min(max, all.Length - pos);
			byte[] h = { 0x04, (byte)(pos + n >= all.Length ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0x33, (byte)id++, 0 };
			net.Write(h, 0, 8);
			net.Write(all, pos, n);
			pos += n;
		} while(pos < all.Length);
	}

	static int SkipHeaders(byte[] msg) { return BitConverter.ToInt32(msg, 0); }

	// ---- writing ----
	void B(byte v) { output.WriteByte(v); }
	void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
	void I32(int v) { output.Write(BitConverter.GetBytes(v)); }
	void I64(long v) { output.Write(BitConverter.GetBytes(v)); }
	void BVarChar(string s) { B((byte)s.Length); output.Write(Encoding.Unicode.GetBytes(s)); }
	void UsVarChar(string s) { U16(s.Length); output.Write(Encoding.Unicode.GetBytes(s)); }

	void Done(byte token, int status, int curCmd, long count) {
		B(token); U16(status); U16(curCmd); I64(count);
	}

	void Error(int number, byte cls, string message) {
		byte[] server = Encoding.Unicode.GetBytes("StandIn");
		B(0xAA);
		U16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length + 1 + 4);
		I32(number); B(1); B(cls); UsVarChar(message); BVarChar("StandIn"); B(0); I32(1);
	}

	void EnvChange(byte type, byte[] newValue, byte[] oldValue) {
		B(0xE3); U16(1 + 1 + newValue.Length + 1 + oldValue.Length); B(type);
		B((byte)newValue.Length); output.Write(newValue); B((byte)oldValue.Length); output.Write(oldValue);
	}

	// ---- pre-login and login ----
	void PreLogin() {
		// VERSION, ENCRYPTION (not supported), INSTOPT, MARS (off).
		byte[] opts = { 0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xFF };
		output.Write(opts);
		output.Write(new byte[] { 16, 0, 0x03, 0xE8, 0, 0 });
		B(2); B(0); B(0);
	}

	bool Login(byte[] msg) {
		packetSize = Math.Clamp(BitConverter.ToInt32(msg, 8), 512, 32767);
		string Field(int at) {
			int off = BitConverter.ToUInt16(msg, at), len = BitConverter.ToUInt16(msg, at + 2);
			return Encoding.Unicode.GetString(msg, off, len * 2);
		}
		string user = Field(40);
		int pOff = BitConverter.ToUInt16(msg, 44), pLen = BitConverter.ToUInt16(msg, 46) * 2;
		byte[] pw = new byte[pLen];
		for(int i = 0; i < pLen; i++) {
			int b = msg[pOff + i] ^ 0xA5;
			pw[i] = (byte)((b << 4 | b >> 4) & 0xFF);
		}
		string password = Encoding.Unicode.GetString(pw);
		string database = Field(68);
		if(database == "") database = "master";
		// Only the one login and password from the options are accepted, whereas SQL Server checks
		// against its own logins.
		if(user != options.Login || password != options.Password) {
			Error(18456, 14, "Login failed for user '" + user + "'.");
			Done(0xFD, 2, 0, 0);
			Flush();
			return false;
		}
		string folder = FindDatabase(database);
		if(folder == null) {
			Error(4060, 11, "Cannot open database \"" + database + "\" requested by the login. The login failed.");
			Error(18456, 14, "Login failed for user '" + user + "'.");
			Done(0xFD, 2, 0, 0);
			Flush();
			return false;
		}
		OpenDatabase(folder);
		string name = Path.GetFileName(folder);
		B(0xE3); U16(3 + name.Length * 2); B(1); BVarChar(name); B(0);
		EnvChange(7, Collation, new byte[0]);
		byte[] prog = Encoding.Unicode.GetBytes("Microsoft SQL Server");
		B(0xAD); U16(1 + 4 + 1 + prog.Length + 4);
		B(1); output.Write(new byte[] { 0x74, 0, 0, 4 }); B((byte)(prog.Length / 2)); output.Write(prog);
		output.Write(new byte[] { 16, 0, 0x03, 0xE8 });
		Done(0xFD, 0, 0, 0);
		return true;
	}

	// ---- requests ----
	void Batch(string sql) {
		try {
			Execute(sql, new Dictionary<string, object>(), 0xFD);
			Done(0xFD, 0, 0, 0);
		} catch(SqlError e) {
			Error(e.Number, e.Class, e.Message);
			Done(0xFD, 2, 0, 0);
		}
	}

	void Rpc(byte[] msg) {
		int p = SkipHeaders(msg);
		int nameLen = BitConverter.ToUInt16(msg, p); p += 2;
		string proc;
		if(nameLen == 0xFFFF) { proc = "#" + BitConverter.ToUInt16(msg, p); p += 2; }
		else { proc = Encoding.Unicode.GetString(msg, p, nameLen * 2); p += nameLen * 2; }
		p += 2;
		List<KeyValuePair<string, object>> args = new List<KeyValuePair<string, object>>();
		while(p < msg.Length) {
			int n = msg[p++];
			string name = Encoding.Unicode.GetString(msg, p, n * 2); p += n * 2;
			p++;
			args.Add(new KeyValuePair<string, object>(name, ReadValue(msg, ref p)));
		}
		try {
			// Only sp_executesql, called by name or by procedure id 10, runs here; any other
			// stored procedure gives error 2812, where SQL Server would run it.
			if(proc != "#10" && proc.ToLowerInvariant() != "sp_executesql") throw new SqlError(2812, 16, "Could not find stored procedure '" + proc + "'.");
			Dictionary<string, object> parameters = new Dictionary<string, object>();
			// The second argument, sp_executesql's parameter declaration, is skipped, so parameter
			// types come only from the values sent.
			for(int i = 2; i < args.Count; i++) parameters[args[i].Key] = args[i].Value;
			// SET options inside sp_executesql last until it ends, as on SQL Server.
			bool savedFmtOnly = fmtOnly, savedBrowse = browse;
			try {
				Execute((string)args[0].Value, parameters, 0xFF);
			} finally {
				fmtOnly = savedFmtOnly;
				browse = savedBrowse;
			}
			B(0x79); I32(0);
			Done(0xFE, 0, 0, 0);
		} catch(SqlError e) {
			Error(e.Number, e.Class, e.Message);
			Done(0xFE, 2, 0, 0);
		}
	}

	/// <summary>Reads one RPC parameter: its TYPE_INFO, then its value.</summary>
	static object ReadValue(byte[] m, ref int p) {
		byte type = m[p++];
		switch(type) {
			case 0x26: case 0x68: case 0x6D: case 0x6F: {
				p++;
				int len = m[p++];
				if(len == 0) return DBNull.Value;
				int at = p; p += len;
				if(type == 0x6D) return len == 4 ? (object)(double)BitConverter.ToSingle(m, at) : BitConverter.ToDouble(m, at);
				if(type == 0x6F) {
					DateTime d = new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(m, at));
					if(len == 8) d = d.AddMilliseconds(BitConverter.ToUInt32(m, at + 4) * 10 / 3.0);
					return d.ToString("yyyy-MM-dd HH:mm:ss.fff");
				}
				return len switch { 1 => m[at], 2 => BitConverter.ToInt16(m, at), 4 => BitConverter.ToInt32(m, at), _ => BitConverter.ToInt64(m, at) };
			}
			case 0x6A: case 0x6C: {
				p += 3;
				byte scale = m[p - 1];
				int len = m[p++];
				if(len == 0) return DBNull.Value;
				decimal v = 0, f = 1;
				for(int i = 1; i < len; i++) { v += m[p + i] * f; f *= 256; }
				v /= (decimal)Math.Pow(10, scale);
				if(m[p] == 0) v = -v;
				p += len;
				// Decimal and numeric parameters come back as double, so digits beyond double
				// precision are lost, where SQL Server keeps them exact.
				return (double)v;
			}
			case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD: {
				int max = BitConverter.ToUInt16(m, p); p += 2;
				bool text = type != 0xA5 && type != 0xAD;
				if(text) p += 5;
				byte[] data;
				if(max == 0xFFFF) {
					long total = BitConverter.ToInt64(m, p); p += 8;
					if(total == -1) return DBNull.Value;
					MemoryStream s = new MemoryStream();
					for(int chunk; (chunk = BitConverter.ToInt32(m, p)) != 0; p += chunk) { p += 4; s.Write(m, p, chunk); }
					p += 4;
					data = s.ToArray();
				} else {
					int len = BitConverter.ToUInt16(m, p); p += 2;
					if(len == 0xFFFF) return DBNull.Value;
					data = m[p..(p + len)]; p += len;
				}
				if(!text) return data;
				return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(data) : Encoding.Latin1.GetString(data);
			}
			default: throw new InvalidDataException("parameter type " + type);
		}
	}

	void TransactionRequest(byte[] msg) {
		int p = SkipHeaders(msg);
		int request = BitConverter.ToUInt16(msg, p);
		// Every transaction here gets the same descriptor, 1, where SQL Server gives each
		// transaction its own.
		byte[] descriptor = BitConverter.GetBytes(1L);
		try {
			switch(request) {
				case 5: Transaction("BEGIN"); EnvChange(8, descriptor, new byte[0]); break;
				case 7: Transaction("COMMIT"); EnvChange(9, new byte[0], descriptor); break;
				case 8: Transaction("ROLLBACK"); EnvChange(10, new byte[0], descriptor); break;
				// Only begin, commit and rollback requests are served; any other transaction
				// request, such as saving a point, gets error 3933 here.
				default: throw new SqlError(3933, 16, "Transaction request " + request + " is not supported.");
			}
			Done(0xFD, 0, 0, 0);
		} catch(SqlError e) {
			Error(e.Number, e.Class, e.Message);
			Done(0xFD, 2, 0, 0);
		}
	}

	// ---- results ----
	void WriteColumns(List<Column> columns, List<string[]> tables) {
		B(0x81); U16(columns.Count);
		foreach(Column c in columns) {
			I32(0);
			U16(c.Key ? 0x08 : 0x09);
			B(c.Type);
			if(c.Type == 0xE7) { U16(c.Length); output.Write(Collation); }
			else if(c.Type == 0xA5) U16(8000);
			else B((byte)c.Length);
			BVarChar(c.Name);
		}
		if(tables == null) return;
		MemoryStream names = new MemoryStream();
		foreach(string[] t in tables) {
			names.WriteByte((byte)t.Length);
			foreach(string part in t) {
				names.Write(BitConverter.GetBytes((ushort)part.Length));
				names.Write(Encoding.Unicode.GetBytes(part));
			}
		}
		B(0xA4); U16((int)names.Length); output.Write(names.ToArray());
		MemoryStream info = new MemoryStream();
		for(int i = 0; i < columns.Count; i++) {
			Column c = columns[i];
			bool different = c.BaseName != null && c.BaseName != c.Name;
			info.WriteByte((byte)(i + 1));
			info.WriteByte(c.TableNum);
			info.WriteByte((byte)((c.TableNum == 0 ? 0x04 : 0) | (c.Key ? 0x08 : 0) | (different ? 0x20 : 0)));
			if(different) {
				info.WriteByte((byte)c.BaseName.Length);
				info.Write(Encoding.Unicode.GetBytes(c.BaseName));
			}
		}
		B(0xA5); U16((int)info.Length); output.Write(info.ToArray());
	}

	void WriteRow(List<Column> columns, object[] row) {
		B(0xD1);
		for(int i = 0; i < columns.Count; i++) {
			Column c = columns[i];
			object v = row[i];
			if(c.Type == 0xE7) {
				if(v is DBNull) { if(c.Length == 0xFFFF) I64(-1); else U16(0xFFFF); continue; }
				byte[] s = Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
				if(c.Length == 0xFFFF) { I64(s.Length); if(s.Length > 0) { I32(s.Length); output.Write(s); } I32(0); }
				else { U16(s.Length); output.Write(s); }
			} else if(c.Type == 0xA5) {
				if(v is DBNull) { U16(0xFFFF); continue; }
				byte[] b = (byte[])v; U16(b.Length); output.Write(b);
			} else if(v is DBNull) {
				B(0);
			} else if(c.Type == 0x6D) {
				B(8); output.Write(BitConverter.GetBytes(Convert.ToDouble(v)));
			} else if(c.Length == 4) {
				B(4); I32(Convert.ToInt32(v));
			} else {
				B(8); I64(Convert.ToInt64(v));
			}
		}
	}
}
