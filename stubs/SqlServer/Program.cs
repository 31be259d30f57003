// Stand-in for SQL Server (it can't be had here): a small server on 127.0.0.1 that speaks TDS to
// SqlClient and hands the SQL to SQLite. Each database is a folder in the data folder, each
// schema a SQLite file in it.
//   dotnet SqlServer.dll [--port 1433] [--data DIR] [--seed DIR] [--login sa] [--password PW]
// --seed DIR holds DIR/<database>/<schema>.sql scripts (SQLite SQL); a database whose folder
// is missing from the data folder is created from them.
using System.Net;
using System.Net.Sockets;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public class Options {
	public int Port = 1433;
	public string Data = "data";
	public string Seed;
	public string Login = "sa";
	public string Password = "Sa123456";
}

public static class Program {
	public static void Main(string[] args) {
		Options o = new Options();
		for(int i = 0; i + 1 < args.Length; i += 2) {
			string v = args[i + 1];
			switch(args[i]) {
				case "--port": o.Port = int.Parse(v); break;
				case "--data": o.Data = v; break;
				case "--seed": o.Seed = v; break;
				case "--login": o.Login = v; break;
				case "--password": o.Password = v; break;
				default: throw new ArgumentException("unknown option " + args[i]);
			}
		}
		o.Data = Path.GetFullPath(o.Data);
		Directory.CreateDirectory(Path.Combine(o.Data, "master"));
		if(o.Seed != null) Seed(o.Seed, o.Data);
		TcpListener listener = new TcpListener(IPAddress.Loopback, o.Port);
		listener.Start();
		Console.WriteLine("listening on 127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port + ", data " + o.Data);
		while(true) {
			TcpClient client = listener.AcceptTcpClient();
			Thread t = new Thread(() => new Session(client, o).Run()) { IsBackground = true };
			t.Start();
		}
	}

	static void Seed(string seed, string data) {
		foreach(string dbDir in Directory.GetDirectories(seed)) {
			string target = Path.Combine(data, Path.GetFileName(dbDir));
			if(Directory.Exists(target)) continue;
			Directory.CreateDirectory(target);
			foreach(string script in Directory.GetFiles(dbDir, "*.sql")) {
				string file = Path.Combine(target, Path.GetFileNameWithoutExtension(script) + ".db");
				using SqliteConnection c = new SqliteConnection("Data Source=" + file + ";Pooling=False");
				c.Open();
				using SqliteCommand cmd = c.CreateCommand();
				cmd.CommandText = File.ReadAllText(script);
				cmd.ExecuteNonQuery();
			}
		}
	}
}
