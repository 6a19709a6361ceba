// Stand-in for the SQL Server instance that Hazus-MH installs (not part of this project). It listens on a TCP port of
// this machine and speaks as much of the TDS protocol as System.Data.SqlClient uses: pre-login (no encryption),
// login (a SQL Server login is let in only with the user name and password Hazus setup recorded, HazusSetup.cs;
// Windows logins need Kerberos, which this machine hasn't, so the client stops before it reaches here), SQL batches, RPC sp_executesql with parameters, rowsets, DONE and ERROR tokens. Each database is a SQLite
// file "<name>.sqlite" in the data folder; the query text runs there as sent, with the schema prefix "dbo." dropped
// and INFORMATION_SCHEMA.VIEWS read from SQLite's own catalogue. "USE x" and "CREATE DATABASE x" are answered here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.Win32;
using Mono.Data.Sqlite;

namespace Hazus
{
	public class HazusSqlServer : IDisposable
	{
		private readonly string _folder;
		private TcpListener _listener;
		private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

		public HazusSqlServer(string dataFolder) { _folder = dataFolder; }

		public int Port { get { return ((IPEndPoint)_listener.LocalEndpoint).Port; } }

		/// <summary>Listens on 127.0.0.1 at the port (0: any free one).</summary>
		public void Start(int port)
		{
			_listener = new TcpListener(IPAddress.Loopback, port);
			_listener.Start();
			new Thread(Accept) { IsBackground = true }.Start();
		}

		public void Dispose() { try { _listener.Stop(); } catch { } }

		private void Accept()
		{
			try
			{
				while (true)
				{
					TcpClient client = _listener.AcceptTcpClient();
					new Thread(() => Serve(client)) { IsBackground = true }.Start();
				}
			}
			catch (SocketException) { }
			catch (ObjectDisposedException) { }
		}

		private string DatabaseFile(string name) { return Path.Combine(_folder, name + ".sqlite"); }

		private void Serve(TcpClient client)
		{
			SqliteConnection db = null;
			try
			{
				using (NetworkStream net = client.GetStream())
				{
					string database = "master";
					byte type;
					byte[] msg;
					while ((msg = ReadMessage(net, out type)) != null)
					{
						TdsWriter w = new TdsWriter();
						if (type == 0x12)
							PreLogin(w);
						else if (type == 0x10)
						{
							if (!LoginRecorded(msg))
							{
								w.Error(18456, "Login failed for user '" + Login7Text(msg, 40) + "'.", 0xFD);
								w.Send(net);
								return;
							}
							string asked = Login7Text(msg, 68);
							if (asked != "")
								database = asked;
							w.LoginAck();
							db = Open(database);
							w.EnvChange(1, database, "master");
							w.EnvChangeBytes(7, Collation);
							w.EnvChange(4, "4096", "4096");
							w.Done(0, 0, 0, 0xFD);
						}
						else if (type == 0x01)
						{
							string sql = Encoding.Unicode.GetString(msg, Headers(msg), msg.Length - Headers(msg));
							Match use = Regex.Match(sql, @"^\s*use\s+\[?([^\]\s;]+)\]?", RegexOptions.IgnoreCase);
							Match create = Regex.Match(sql, @"^\s*create\s+database\s+\[?([^\]\s;]+)\]?", RegexOptions.IgnoreCase);
							if (use.Success)
							{
								if (File.Exists(DatabaseFile(use.Groups[1].Value)))
								{
									if (db != null) db.Dispose();
									db = Open(use.Groups[1].Value);
									w.EnvChange(1, use.Groups[1].Value, database);
									database = use.Groups[1].Value;
									w.Done(0, 0, 0, 0xFD);
								}
								else
									w.Error(911, "Database '" + use.Groups[1].Value + "' does not exist.", 0xFD);
							}
							else if (create.Success)
							{
								Open(create.Groups[1].Value).Dispose();
								w.Done(0, 0, 0, 0xFD);
							}
							else
								Run(db, sql, null, w, false);
						}
						else if (type == 0x03)
							Rpc(db, msg, w);
						else if (type == 0x06 || type == 0x0E)
							w.Done(0x20, 0, 0, 0xFD);
						w.Send(net);
					}
				}
			}
			catch (IOException) { }
			finally
			{
				if (db != null) db.Dispose();
				client.Close();
			}
		}

		private SqliteConnection Open(string database)
		{
			SqliteConnection db = new SqliteConnection("Data Source=" + DatabaseFile(database));
			db.Open();
			return db;
		}

		/// <summary>One message: the packets up to the one marked end-of-message.</summary>
		private static byte[] ReadMessage(Stream net, out byte type)
		{
			MemoryStream body = new MemoryStream();
			type = 0;
			while (true)
			{
				byte[] head = ReadExactly(net, 8);
				if (head == null)
					return null;
				type = head[0];
				int length = (head[2] << 8) | head[3];
				byte[] data = ReadExactly(net, length - 8);
				if (data == null)
					return null;
				body.Write(data, 0, data.Length);
				if ((head[1] & 0x01) != 0)
					return body.ToArray();
			}
		}

		private static byte[] ReadExactly(Stream net, int count)
		{
			byte[] buf = new byte[count];
			int read = 0;
			while (read < count)
			{
				int n = net.Read(buf, read, count - read);
				if (n <= 0)
					return null;
				read += n;
			}
			return buf;
		}

		private static void PreLogin(TdsWriter w)
		{
			// VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
			byte[][] values = { new byte[] { 11, 0, 0x0B, 0xB8, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[] { 0, 0, 0, 0 }, new byte[] { 0 } };
			int offset = values.Length * 5 + 1;
			for (int i = 0; i < values.Length; i++)
			{
				w.Byte((byte)i);
				w.UShortBE(offset);
				w.UShortBE(values[i].Length);
				offset += values[i].Length;
			}
			w.Byte(0xFF);
			foreach (byte[] v in values)
				w.Bytes(v);
			w.Type = 0x04;
		}

		/// <summary>A text of the LOGIN7 message, whose offset and length stand at pos (user name 40, password 44, database 68).</summary>
		private static string Login7Text(byte[] msg, int pos)
		{
			int offset = BitConverter.ToUInt16(msg, pos), chars = BitConverter.ToUInt16(msg, pos + 2);
			return Encoding.Unicode.GetString(msg, offset, chars * 2);
		}

		/// <summary>The user name and password are those Hazus setup recorded; TDS sends each password byte with its halves swapped, XOR 0xA5.</summary>
		private static bool LoginRecorded(byte[] msg)
		{
			int offset = BitConverter.ToUInt16(msg, 44);
			byte[] pwd = new byte[BitConverter.ToUInt16(msg, 46) * 2];
			for (int i = 0; i < pwd.Length; i++) { int b = msg[offset + i] ^ 0xA5; pwd[i] = (byte)((b << 4 | b >> 4) & 0xFF); }
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(HazusSetup.GeneralKey))
				return key != null && string.Equals(Login7Text(msg, 40), (string)key.GetValue("uid"), StringComparison.OrdinalIgnoreCase)
					&& Encoding.Unicode.GetString(pwd) == (string)key.GetValue("pwd");
		}

		/// <summary>The length of the ALL_HEADERS block at the start of a batch or RPC.</summary>
		private static int Headers(byte[] msg)
		{
			return msg.Length >= 4 ? BitConverter.ToInt32(msg, 0) : 0;
		}

		/// <summary>sp_executesql (procedure id 10 or by name): the statement, its declarations, the parameters.</summary>
		private void Rpc(SqliteConnection db, byte[] msg, TdsWriter w)
		{
			int p = Headers(msg);
			int nameLen = BitConverter.ToUInt16(msg, p); p += 2;
			string proc;
			if (nameLen == 0xFFFF) { proc = BitConverter.ToUInt16(msg, p) == 10 ? "sp_executesql" : "?"; p += 2; }
			else { proc = Encoding.Unicode.GetString(msg, p, nameLen * 2); p += nameLen * 2; }
			p += 2; // option flags
			List<KeyValuePair<string, object>> args = new List<KeyValuePair<string, object>>();
			while (p < msg.Length)
			{
				int len = msg[p++];
				string name = Encoding.Unicode.GetString(msg, p, len * 2); p += len * 2;
				p++; // status
				args.Add(new KeyValuePair<string, object>(name, ReadValue(msg, ref p)));
			}
			if (!proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) || args.Count == 0)
			{
				w.Error(2812, "Could not find stored procedure '" + proc + "'.", 0xFE);
				return;
			}
			Run(db, Convert.ToString(args[0].Value), args.GetRange(Math.Min(2, args.Count), Math.Max(0, args.Count - 2)), w, true);
		}

		private static object ReadValue(byte[] msg, ref int p)
		{
			byte type = msg[p++];
			switch (type)
			{
				case 0xE7: case 0xEF: case 0xA7: case 0xAF:
					{
						int max = BitConverter.ToUInt16(msg, p); p += 2 + 5;
						Encoding enc = type == 0xE7 || type == 0xEF ? Encoding.Unicode : Encoding.GetEncoding(1252);
						if (max == 0xFFFF)
						{
							ulong total = BitConverter.ToUInt64(msg, p); p += 8;
							if (total == ulong.MaxValue) return DBNull.Value;
							MemoryStream data = new MemoryStream();
							int chunk;
							while ((chunk = BitConverter.ToInt32(msg, p)) != 0) { data.Write(msg, p + 4, chunk); p += 4 + chunk; }
							p += 4;
							return enc.GetString(data.ToArray());
						}
						int len = BitConverter.ToUInt16(msg, p); p += 2;
						if (len == 0xFFFF) return DBNull.Value;
						string s = enc.GetString(msg, p, len); p += len;
						return s;
					}
				case 0x26: case 0x6D: case 0x68:
					{
						p++; // maximum length
						int len = msg[p++];
						object v = DBNull.Value;
						if (len == 1) v = (long)msg[p];
						else if (len == 2) v = (long)BitConverter.ToInt16(msg, p);
						else if (len == 4) v = type == 0x6D ? (object)(double)BitConverter.ToSingle(msg, p) : BitConverter.ToInt32(msg, p);
						else if (len == 8) v = type == 0x6D ? (object)BitConverter.ToDouble(msg, p) : BitConverter.ToInt64(msg, p);
						p += len;
						return v;
					}
				default:
					throw new NotSupportedException("parameter type 0x" + type.ToString("X2"));
			}
		}

		/// <summary>Runs the query text on the database and writes its rowsets and counts, or the error.</summary>
		private static void Run(SqliteConnection db, string sql, List<KeyValuePair<string, object>> args, TdsWriter w, bool rpc)
		{
			sql = Regex.Replace(sql, @"(\[dbo\]|\bdbo)\.", "", RegexOptions.IgnoreCase);
			sql = Regex.Replace(sql, @"\bINFORMATION_SCHEMA\.VIEWS\b",
				"(SELECT name AS TABLE_NAME, sql AS VIEW_DEFINITION FROM sqlite_master WHERE type = 'view')", RegexOptions.IgnoreCase);
			// ALTER VIEW: SQLite has none, so the view is made again.
			Match alter = Regex.Match(sql, @"^\s*alter\s+view\s+\[?(\w+)\]?", RegexOptions.IgnoreCase);
			if (alter.Success)
				sql = "DROP VIEW IF EXISTS " + alter.Groups[1].Value + "; CREATE VIEW " + alter.Groups[1].Value + sql.Substring(alter.Index + alter.Length);
			byte doneToken = rpc ? (byte)0xFF : (byte)0xFD;
			try
			{
				using (SqliteCommand cmd = new SqliteCommand(sql, db))
				{
					if (args != null)
						foreach (KeyValuePair<string, object> a in args)
							cmd.Parameters.AddWithValue(a.Key, a.Value);
					using (SqliteDataReader rdr = cmd.ExecuteReader())
					{
						do
						{
							if (rdr.FieldCount > 0)
								w.RowSet(rdr, doneToken);
						} while (rdr.NextResult());
						w.Done(0x10, 0, Math.Max(0, rdr.RecordsAffected), doneToken);
					}
				}
			}
			catch (SqliteException ex)
			{
				w.Error(208, ex.Message, doneToken);
			}
			if (rpc)
			{
				w.Byte(0x79); w.Int(0);
				w.Done(0, 0, 0, 0xFE);
			}
		}
	}
}
