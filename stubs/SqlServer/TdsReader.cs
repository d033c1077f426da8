// Part of the SQL Server stand-in (see Program.cs): reads the parameters of an RPC request, each a name,
// status flags, TYPE_INFO and value, as System.Data.SqlClient writes them for sp_executesql.

using System;
using System.Text;

namespace SqlServerStandIn
{
	class TdsReader
	{
		readonly byte[] _b;
		int _pos;

		public TdsReader(byte[] b, int pos) { _b = b; _pos = pos; }

		/// <summary>More parameters follow (an RPC ends at the message's end or at a batch separator).</summary>
		public bool More { get { return _pos < _b.Length && _b[_pos] != 0x80 && _b[_pos] != 0xFF; } }
		public int Byte() { return _b[_pos++]; }
		public int UShort() { _pos += 2; return BitConverter.ToUInt16(_b, _pos - 2); }
		public int Int() { _pos += 4; return BitConverter.ToInt32(_b, _pos - 4); }
		public string Chars(int n) { return Encoding.Unicode.GetString(Bytes(n * 2)); }

		public byte[] Bytes(int n)
		{
			var r = new byte[n];
			Buffer.BlockCopy(_b, _pos, r, 0, n);
			_pos += n;
			return r;
		}

		/// <summary>A PLP value ((n)varchar(max), varbinary(max)): total length, then chunks up to a zero one.</summary>
		byte[] Plp()
		{
			if (BitConverter.ToInt64(_b, _pos) == -1) { _pos += 8; return null; }
			_pos += 8;
			var ms = new System.IO.MemoryStream();
			for (int n; (n = Int()) > 0; ) ms.Write(Bytes(n), 0, n);
			return ms.ToArray();
		}

		/// <summary>One parameter's TYPE_INFO and value; null for NULL.</summary>
		public object Value()
		{
			int type = Byte();
			switch (type)
			{
				case 0x26: case 0x24: case 0x68: case 0x6D: case 0x6E: case 0x6F:  // INTN GUID BITN FLTN MONEYN DATETIMN
				{
					Byte();
					int n = Byte();
					return n == 0 ? null : Fixed(type, Bytes(n));
				}
				case 0x6A: case 0x6C:  // DECIMALN NUMERICN: size, precision, scale; then sign and magnitude
				{
					Byte(); Byte();
					byte scale = (byte)Byte();
					int n = Byte();
					if (n == 0) return null;
					bool negative = Byte() == 0;
					var m = new byte[12];
					Buffer.BlockCopy(Bytes(n - 1), 0, m, 0, Math.Min(12, n - 1));
					return new decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), negative, scale);
				}
				case 0x28: case 0x2A:  // DATEN, DATETIME2N (scale): time in 10^-scale s, then days since 0001-01-01
				{
					int scale = type == 0x28 ? 0 : Byte();
					int n = Byte();
					if (n == 0) return null;
					byte[] b = Bytes(n);
					long time = 0;
					for (int i = n - 4; i >= 0; i--) time = time << 8 | b[i];
					return DateTime.MinValue.AddDays(b[n - 3] | b[n - 2] << 8 | b[n - 1] << 16).AddTicks(time * (long)Math.Pow(10, 7 - scale));
				}
				case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:  // (N)VARCHAR (N)CHAR VARBINARY BINARY
				{
					int max = UShort();
					if (type != 0xA5 && type != 0xAD) Bytes(5);  // collation
					int n = max == 0xFFFF ? 0 : UShort();
					byte[] b = max == 0xFFFF ? Plp() : n == 0xFFFF ? null : Bytes(n);
					return b == null ? null : Decode(type, b);
				}
				case 0x23: case 0x63: case 0x22:  // TEXT NTEXT IMAGE
				{
					Int();
					if (type != 0x22) Bytes(5);
					int n = Int();
					return n == -1 ? null : Decode(type, Bytes(n));
				}
				default:
					throw new NotSupportedException("Parameter type 0x" + type.ToString("X2") + " is not supported by the SQL Server stand-in.");
			}
		}

		static object Decode(int type, byte[] b)
		{
			if (type == 0xA5 || type == 0xAD || type == 0x22) return b;
			return (type == 0xE7 || type == 0xEF || type == 0x63 ? Encoding.Unicode : Encoding.GetEncoding(1252)).GetString(b);
		}

		static object Fixed(int type, byte[] b)
		{
			int n = b.Length;
			switch (type)
			{
				case 0x26: return n == 1 ? b[0] : n == 2 ? BitConverter.ToInt16(b, 0) : n == 4 ? BitConverter.ToInt32(b, 0) : (object)BitConverter.ToInt64(b, 0);
				case 0x24: return new Guid(b);
				case 0x68: return b[0] != 0;
				case 0x6D: return n == 4 ? BitConverter.ToSingle(b, 0) : (object)BitConverter.ToDouble(b, 0);
				case 0x6E: return (n == 4 ? BitConverter.ToInt32(b, 0) : (long)BitConverter.ToInt32(b, 0) << 32 | BitConverter.ToUInt32(b, 4)) / 10000m;
				default:  // DATETIMN: days and minutes (4), or days and 1/300 s (8), since 1900-01-01
					return n == 4 ? TdsWriter.Epoch.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
						: TdsWriter.Epoch.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3));
			}
		}
	}
}
