// Stand-in for Microsoft SQL Server, which can't be had here. A small TDS 7.4 listener on 127.0.0.1 that
// accepts the connection System.Data.SqlClient opens (pre-login answered "encryption not supported", so no
// TLS; LOGIN7 with any SQL login) and runs SQL batches and sp_executesql on one SQLite file per database,
// <datadir>/<database>.db, through Mono.Data.Sqlite (Engine.cs maps the few T-SQL forms used).
//   start:  mono SqlServerStandIn.exe <port> <datadir>     (port 0 picks a free port)
//   prints: listening on 127.0.0.1,<port>
//   connection string: server=127.0.0.1,<port>;database=<name>;user id=<any>;password=<any>

using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
	static class Program
	{
		internal static string DataDir;

		static int Main(string[] args)
		{
			if (args.Length < 1)
			{
				Console.Error.WriteLine("usage: mono SqlServerStandIn.exe <port> [datadir]");
				return 1;
			}
			DataDir = Path.GetFullPath(args.Length > 1 ? args[1] : ".");
			Directory.CreateDirectory(DataDir);
			var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
			listener.Start();
			Console.WriteLine("listening on 127.0.0.1," + ((IPEndPoint)listener.LocalEndpoint).Port);
			Console.Out.Flush();
			while (true)
			{
				TcpClient client = listener.AcceptTcpClient();
				var t = new Thread(() => new Session(client).Run());
				t.IsBackground = true;
				t.Start();
			}
		}
	}

	/// <summary>One client connection: reads TDS messages (packets joined up to end-of-message) and answers each.</summary>
	class Session
	{
		readonly TcpClient _client;
		readonly Stream _stream;
		int _packetSize = 4096, _nextPacketSize;
		Engine _db;

		public Session(TcpClient client)
		{
			_client = client;
			_client.NoDelay = true;
			_stream = client.GetStream();
		}

		public void Run()
		{
			try
			{
				byte type;
				byte[] msg;
				while ((msg = ReadMessage(out type)) != null)
				{
					var w = new TdsWriter();
					switch (type)
					{
						case 0x12: w = PreLoginReply(); break;
						case 0x10: w = Login(msg); break;
						case 0x01: w = Batch(msg); break;
						case 0x03: w = Rpc(msg); break;
						case 0x06: w.Done(0x20, 0, 0); break;  // attention: acknowledge
						default:
							w.Error(50000, "TDS message type " + type + " is not supported by the SQL Server stand-in.");
							w.Done(0x02, 0, 0);
							break;
					}
					Send(w.ToArray());
					if (_nextPacketSize > 0) _packetSize = _nextPacketSize;
				}
			}
			catch (Exception) { }  // a dropped or malformed connection ends only this session
			finally { _client.Close(); }
		}

		byte[] ReadMessage(out byte type)
		{
			var hdr = new byte[8];
			var body = new MemoryStream();
			type = 0;
			while (true)
			{
				if (!ReadExact(hdr)) return null;
				type = hdr[0];
				var data = new byte[((hdr[2] << 8) | hdr[3]) - 8];
				if (!ReadExact(data)) return null;
				body.Write(data, 0, data.Length);
				if ((hdr[1] & 0x01) != 0) return body.ToArray();
			}
		}

		bool ReadExact(byte[] buf)
		{
			int got = 0;
			while (got < buf.Length)
			{
				int n = _stream.Read(buf, got, buf.Length - got);
				if (n <= 0) return false;
				got += n;
			}
			return true;
		}

		/// <summary>Sends a tabular-result message (type 4), split into packets of the negotiated size.</summary>
		void Send(byte[] data)
		{
			int max = _packetSize - 8, pos = 0;
			byte id = 1;
			do
			{
				int n = Math.Min(max, data.Length - pos);
				bool last = pos + n >= data.Length;
				int len = n + 8;
				var pkt = new byte[len];
				pkt[0] = 0x04;
				pkt[1] = (byte)(last ? 1 : 0);
				pkt[2] = (byte)(len >> 8);
				pkt[3] = (byte)len;
				pkt[6] = id++;
				Buffer.BlockCopy(data, pos, pkt, 8, n);
				_stream.Write(pkt, 0, len);
				pos += n;
			} while (pos < data.Length);
			_stream.Flush();
		}

		/// <summary>VERSION 11.0.2100, ENCRYPTION = not supported, INSTOPT = ok, MARS = off.</summary>
		static TdsWriter PreLoginReply()
		{
			byte[][] values = { new byte[] { 11, 0, 0x08, 0x34, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[] { 0 } };
			byte[] tokens = { 0, 1, 2, 4 };
			var w = new TdsWriter();
			int offset = tokens.Length * 5 + 1;
			for (int i = 0; i < tokens.Length; i++)
			{
				w.Byte(tokens[i]);
				w.Byte((byte)(offset >> 8)); w.Byte((byte)offset);
				w.Byte(0); w.Byte((byte)values[i].Length);
				offset += values[i].Length;
			}
			w.Byte(0xFF);
			foreach (byte[] v in values) w.Bytes(v);
			return w;
		}

		static string LoginField(byte[] msg, int at)
		{
			int offset = BitConverter.ToUInt16(msg, at), chars = BitConverter.ToUInt16(msg, at + 2);
			return Encoding.Unicode.GetString(msg, offset, chars * 2);
		}

		/// <summary>LOGIN7: takes the database (created on first use) and packet size; any login is accepted.</summary>
		TdsWriter Login(byte[] msg)
		{
			var w = new TdsWriter();
			string database = LoginField(msg, 68);
			if (database.Length == 0) database = "master";
			try
			{
				_db = Engine.Open(database);
			}
			catch (Exception ex)
			{
				w.Error(4060, "Cannot open database \"" + database + "\" requested by the login. " + ex.Message);
				w.Done(0x02, 0, 0);
				return w;
			}
			int size = BitConverter.ToInt32(msg, 8);
			if (size < 512 || size > 32767) size = _packetSize;
			w.EnvChange(1, database, "master");
			w.Token(0xE3, b => { b.Byte(7); b.Byte(5); b.Bytes(TdsWriter.Collation); b.Byte(0); });
			w.Token(0xAD, b =>
			{
				b.Byte(1);
				b.Bytes(new byte[] { 0x74, 0, 0, 4 });  // TDS 7.4
				b.BVarChar("Microsoft SQL Server");
				b.Bytes(new byte[] { 11, 0, 0x08, 0x34 });
			});
			w.EnvChange(4, size.ToString(), _packetSize.ToString());
			w.Done(0, 0, 0);
			_nextPacketSize = size;
			return w;
		}

		/// <summary>ALL_HEADERS (TDS 7.2+) come first in a batch or RPC request: where they end.</summary>
		static int AfterHeaders(byte[] msg)
		{
			int start = BitConverter.ToInt32(msg, 0);
			return start < 4 || start > msg.Length ? 0 : start;
		}

		static TdsWriter Refused(int number, string message)
		{
			var w = new TdsWriter();
			w.Error(number, message);
			w.Done(0x02, 0, 0);
			return w;
		}

		static TdsWriter NotLoggedIn()
		{
			return Refused(18456, "Login failed: no login was received on this connection.");
		}

		/// <summary>SQL batch: ALL_HEADERS then the UCS-2 text.</summary>
		TdsWriter Batch(byte[] msg)
		{
			int start = AfterHeaders(msg);
			string sql = Encoding.Unicode.GetString(msg, start, msg.Length - start);
			if (_db == null) return NotLoggedIn();
			return _db.Run(sql);
		}

		/// <summary>
		/// RPC request, as SqlClient sends a command with parameters: sp_executesql (ProcID 10, or by name) with
		/// the statement, the parameters' declarations, then the parameters, which the statement names.
		/// </summary>
		TdsWriter Rpc(byte[] msg)
		{
			var r = new TdsReader(msg, AfterHeaders(msg));
			int n = r.UShort();
			string proc = n == 0xFFFF ? (r.UShort() == 10 ? "sp_executesql" : "") : r.Chars(n);
			r.UShort();  // option flags
			if (!proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase))
				return Refused(2812, "Could not find stored procedure '" + proc + "'.");
			if (_db == null) return NotLoggedIn();
			string sql = null;
			var args = new Dictionary<string, object>();
			for (int i = 0; r.More; i++)
			{
				string name = r.Chars(r.Byte());
				r.Byte();  // status flags
				object value = r.Value();
				if (i == 0) sql = (string)value;
				else if (i > 1) args[name] = value;
			}
			return _db.Run(sql, args);
		}
	}
}
