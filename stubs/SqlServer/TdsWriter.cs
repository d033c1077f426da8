// Part of the SQL Server stand-in (see Program.cs): writes the TDS 7.4 tokens of a server reply.

using System;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
	/// <summary>How one result column goes on the wire.</summary>
	enum WireType { Int4, Int8, Guid, DateTime, Money, Float, Bit, NVarChar, VarBinary }

	class TdsWriter
	{
		/// <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
		internal static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
		internal static readonly DateTime Epoch = new DateTime(1900, 1, 1);
		readonly MemoryStream _ms = new MemoryStream();

		public byte[] ToArray() { return _ms.ToArray(); }
		public void Byte(byte b) { _ms.WriteByte(b); }
		public void Bytes(byte[] b) { _ms.Write(b, 0, b.Length); }
		public void UShort(int v) { Bytes(BitConverter.GetBytes((ushort)v)); }
		public void Int(int v) { Bytes(BitConverter.GetBytes(v)); }
		public void Long(long v) { Bytes(BitConverter.GetBytes(v)); }
		public void BVarChar(string s) { Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
		public void UsVarChar(string s) { UShort(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

		/// <summary>A token with a two-byte length ahead of its body.</summary>
		public void Token(byte token, Action<TdsWriter> body)
		{
			var b = new TdsWriter();
			body(b);
			byte[] data = b.ToArray();
			Byte(token);
			UShort(data.Length);
			Bytes(data);
		}

		public void EnvChange(byte type, string newValue, string oldValue)
		{
			Token(0xE3, b => { b.Byte(type); b.BVarChar(newValue); b.BVarChar(oldValue); });
		}

		public void Error(int number, string message)
		{
			Token(0xAA, b =>
			{
				b.Int(number); b.Byte(1); b.Byte(16);
				b.UsVarChar(message); b.BVarChar("SqlServerStandIn"); b.BVarChar(""); b.Int(1);
			});
		}

		/// <summary>DONE (0xFD), or DONEINPROC (0xFF) for the statements that sp_executesql runs.</summary>
		public byte DoneToken = 0xFD;

		/// <summary>status: 0x01 more, 0x02 error, 0x10 count valid, 0x20 attention acknowledged.</summary>
		public void Done(int status, int curCmd, long rows)
		{
			Byte(DoneToken); UShort(status); UShort(curCmd); Long(rows);
		}

		/// <summary>Ends a stored procedure's reply: RETURNSTATUS, then DONEPROC.</summary>
		public void DoneProc(int status)
		{
			Byte(0x79); Int(status == 0 ? 0 : 1);
			Byte(0xFE); UShort(status); UShort(0); Long(0);
		}

		public void ColMetadata(string[] names, WireType[] types)
		{
			Byte(0x81);
			UShort(names.Length);
			for (int i = 0; i < names.Length; i++)
			{
				Int(0);
				UShort(0x0009);  // nullable, updatability unknown
				switch (types[i])
				{
					case WireType.Int4: Byte(0x26); Byte(4); break;
					case WireType.Int8: Byte(0x26); Byte(8); break;
					case WireType.Guid: Byte(0x24); Byte(16); break;
					case WireType.DateTime: Byte(0x6F); Byte(8); break;
					case WireType.Money: Byte(0x6E); Byte(8); break;
					case WireType.Float: Byte(0x6D); Byte(8); break;
					case WireType.Bit: Byte(0x68); Byte(1); break;
					case WireType.VarBinary: Byte(0xA5); UShort(8000); break;
					default: Byte(0xE7); UShort(8000); Bytes(Collation); break;
				}
				BVarChar(names[i]);
			}
		}

		public void Row(WireType[] types, object[] values)
		{
			Byte(0xD1);
			for (int i = 0; i < types.Length; i++)
			{
				object v = values[i];
				bool isNull = v == null || v is DBNull;
				switch (types[i])
				{
					case WireType.NVarChar:
						if (isNull) { UShort(0xFFFF); break; }
						byte[] s = Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
						UShort(s.Length); Bytes(s);
						break;
					case WireType.VarBinary:
						if (isNull) { UShort(0xFFFF); break; }
						UShort(((byte[])v).Length); Bytes((byte[])v);
						break;
					default:
						if (isNull) { Byte(0); break; }
						Value(types[i], v);
						break;
				}
			}
		}

		void Value(WireType type, object v)
		{
			switch (type)
			{
				case WireType.Int4: Byte(4); Int(Convert.ToInt32(v)); break;
				case WireType.Int8: Byte(8); Long(Convert.ToInt64(v)); break;
				case WireType.Guid: Byte(16); Bytes(((Guid)v).ToByteArray()); break;
				case WireType.Float: Byte(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); break;
				case WireType.Bit: Byte(1); Byte((byte)(Convert.ToBoolean(v) ? 1 : 0)); break;
				case WireType.Money:
					long m = (long)Math.Round(Convert.ToDecimal(v) * 10000m);
					Byte(8); Int((int)(m >> 32)); Int((int)m);
					break;
				case WireType.DateTime:
					var d = (DateTime)v;
					// days since 1900-01-01, then 1/300 seconds since midnight
					long ticks = Math.Min((long)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3), 300L * 86400 - 1);
					Byte(8); Int((d.Date - Epoch).Days); Int((int)ticks);
					break;
			}
		}
	}
}
