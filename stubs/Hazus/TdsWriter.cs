// Part of the stand-in for Hazus-MH's SQL Server (not part of this project): writes the TDS tokens of an answer
// (login acknowledgement, environment changes, column metadata, rows, DONE, ERROR) and sends them as packets.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Mono.Data.Sqlite;

namespace Hazus
{
	internal class TdsWriter
	{
		private readonly MemoryStream _buf = new MemoryStream();
		/// <summary>The packet type of the answer: tabular result.</summary>
		public byte Type = 0x04;

		public void Byte(byte b) { _buf.WriteByte(b); }
		public void Bytes(byte[] b) { _buf.Write(b, 0, b.Length); }
		public void UShort(int v) { Bytes(BitConverter.GetBytes((ushort)v)); }
		public void UShortBE(int v) { Byte((byte)(v >> 8)); Byte((byte)v); }
		public void Int(int v) { Bytes(BitConverter.GetBytes(v)); }
		private void BVarChar(string s) { Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

		public void LoginAck()
		{
			byte[] name = Encoding.Unicode.GetBytes("Microsoft SQL Server");
			Byte(0xAD);
			UShort(1 + 4 + 1 + name.Length + 4);
			Byte(1);
			// The TDS version and the server version written here are fixed, whatever the client
			// sends; real SQL Server answers with the TDS version it agreed on and its own build.
			Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
			Byte((byte)(name.Length / 2));
			Bytes(name);
			Bytes(new byte[] { 11, 0, 0x0B, 0xB8 });
		}

		public void EnvChange(byte type, string now, string before)
		{
			Byte(0xE3);
			UShort(1 + 1 + now.Length * 2 + 1 + before.Length * 2);
			Byte(type);
			BVarChar(now);
			BVarChar(before);
		}

		public void EnvChangeBytes(byte type, byte[] now)
		{
			Byte(0xE3);
			UShort(1 + 1 + now.Length + 1);
			Byte(type);
			Byte((byte)now.Length);
			Bytes(now);
			Byte(0);
		}

		public void Done(int status, int command, long count, byte token)
		{
			Byte(token);
			UShort(status);
			UShort(command);
			Bytes(BitConverter.GetBytes(count));
		}

		public void Error(int number, string message, byte doneToken)
		{
			byte[] text = Encoding.Unicode.GetBytes(message);
			Byte(0xAA);
			UShort(4 + 1 + 1 + 2 + text.Length + 1 + 1 + 4);
			Int(number);
			Byte(1);
			Byte(16);
			UShort(message.Length);
			Bytes(text);
			Byte(0);
			Byte(0);
			Int(1);
			Done(0x02, 0, 0, doneToken);
		}

		/// <summary>
		/// One rowset: each column typed from its values (all whole numbers: int, or bigint when one doesn't fit;
		/// numbers: float; else nvarchar).
		/// </summary>
		public void RowSet(SqliteDataReader rdr, byte doneToken)
		{
			int n = rdr.FieldCount;
			List<object[]> rows = new List<object[]>();
			while (rdr.Read())
			{
				object[] row = new object[n];
				rdr.GetValues(row);
				rows.Add(row);
			}
			char[] kind = new char[n];
			for (int c = 0; c < n; c++)
			{
				kind[c] = 'i';
				foreach (object[] row in rows)
				{
					object v = row[c];
					if (v == null || v is DBNull) continue;
					bool whole = v is long || v is int || v is short || v is byte || v is bool;
					if (whole && kind[c] == 'i' && (Convert.ToInt64(v) > int.MaxValue || Convert.ToInt64(v) < int.MinValue)) kind[c] = 'l';
					else if (!whole && (v is double || v is float || v is decimal) && kind[c] != 's') kind[c] = 'f';
					else if (!whole && !(v is double || v is float || v is decimal)) kind[c] = 's';
				}
				if (kind[c] == 'i' && rows.TrueForAll(r => r[c] == null || r[c] is DBNull) && !IsNumberType(rdr.GetDataTypeName(c)))
					kind[c] = 's';
			}
			Byte(0x81);
			UShort(n);
			for (int c = 0; c < n; c++)
			{
				Int(0);
				UShort(0x0001);
				if (kind[c] == 's') { Byte(0xE7); UShort(8000); Bytes(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); }
				else if (kind[c] == 'f') { Byte(0x6D); Byte(8); }
				else { Byte(0x26); Byte((byte)(kind[c] == 'l' ? 8 : 4)); }
				BVarChar(rdr.GetName(c));
			}
			foreach (object[] row in rows)
			{
				Byte(0xD1);
				for (int c = 0; c < n; c++)
				{
					object v = row[c];
					bool isNull = v == null || v is DBNull;
					if (kind[c] == 's')
					{
						if (isNull) { UShort(0xFFFF); continue; }
						byte[] text = Encoding.Unicode.GetBytes(v is byte[] ? Convert.ToBase64String((byte[])v) : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
						UShort(text.Length);
						Bytes(text);
					}
					else if (isNull) Byte(0);
					else if (kind[c] == 'f') { Byte(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); }
					else if (kind[c] == 'l') { Byte(8); Bytes(BitConverter.GetBytes(Convert.ToInt64(v))); }
					else { Byte(4); Int(Convert.ToInt32(v)); }
				}
			}
			Done(0x11, 0xC1, rows.Count, doneToken);
		}

		private static bool IsNumberType(string declared)
		{
			declared = (declared ?? "").ToUpperInvariant();
			return declared.Contains("INT") || declared.Contains("REAL") || declared.Contains("FLOA") || declared.Contains("DOUB") || declared.Contains("NUM");
		}

		/// <summary>The answer in packets of at most 4096 bytes, the last one marked end-of-message.</summary>
		public void Send(Stream net)
		{
			byte[] data = _buf.ToArray();
			int offset = 0;
			byte id = 1;
			do
			{
				int len = Math.Min(4096 - 8, data.Length - offset);
				bool last = offset + len >= data.Length;
				// The SPID bytes are always 0 here; real SQL Server puts the session's process id
				// in each packet header.
				byte[] head = { Type, (byte)(last ? 1 : 0), (byte)((len + 8) >> 8), (byte)(len + 8), 0, 0, id++, 0 };
				net.Write(head, 0, 8);
				net.Write(data, offset, len);
				offset += len;
			} while (offset < data.Length);
			net.Flush();
		}
	}
}
