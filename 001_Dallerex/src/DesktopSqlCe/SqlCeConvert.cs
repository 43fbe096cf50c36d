/*
 * Converts .NET values into the byte layouts passed to the native SqlCe layer. GetBytes(object,
 * OleDbType) picks the layout from the OLE DB type and hands off to the DateTime, Guid, decimal
 * and numeric helpers. GetString reverses the Unicode encoding, and AddOffset rounds buffer
 * offsets up to 4-byte boundaries.
 */
using System;
using System.Data;
using System.Text;
using System.Data.SqlTypes;
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	public class SqlCeConvert
	{
		public static byte[] GetBytes(DateTime dt)
		{
			byte[] res = new byte[16];
			byte[] part;

			// Layout is six 2-byte values in the order year, month, day, hour, minute, second at
			// offsets 0 to 10, so milliseconds are dropped.
			part = BitConverter.GetBytes((short)dt.Year);
			part.CopyTo(res, 0);

			part = BitConverter.GetBytes((short)dt.Month);
			part.CopyTo(res, 2);

			part = BitConverter.GetBytes((short)dt.Day);
			part.CopyTo(res, 4);

			part = BitConverter.GetBytes((short)dt.Hour);
			part.CopyTo(res, 6);

			part = BitConverter.GetBytes((short)dt.Minute);
			part.CopyTo(res, 8);

			part = BitConverter.GetBytes((short)dt.Second);
			part.CopyTo(res, 10);

			// GetBytes(0) takes an int, so this writes four zero bytes at offsets 12 to 15 and
			// fills the 16-byte buffer.
			part = BitConverter.GetBytes(0);
			part.CopyTo(res, 12);

			return res;
		}

		public static byte[] GetBytes(Guid guid)
		{
			return guid.ToByteArray();
		}

		public static byte[] GetBytes(decimal d)
		{
			SqlDecimal sqlDec = new SqlDecimal(d);
			return sqlDec.BinData;
		}

		/// <summary>
		/// Builds a 19-byte numeric value: byte 0 is precision, byte 1 is scale, byte 2 is 1 for
		/// positive or 0 for negative, and bytes 3 to 18 are the 16 data bytes of SqlDecimal. For
		/// 12.5m the scale is 1 and the data holds the unscaled 125.
		/// </summary>
		public static byte[] GetDbNumeric(decimal d)
		{
			SqlDecimal sqlDec = new SqlDecimal(d);

			byte[] bin = new byte[19];
			bin[0] = sqlDec.Precision;
			bin[1] = sqlDec.Scale;
			bin[2] = sqlDec.IsPositive ? (byte)1 : (byte)0;
			sqlDec.BinData.CopyTo(bin, 3);

			return bin;
		}

		public static byte[] GetDbNumeric(double d)
		{
			SqlDecimal sqlDec = new SqlDecimal(d);

			byte[] bin = new byte[19];
			bin[0] = sqlDec.Precision;
			bin[1] = sqlDec.Scale;
			bin[2] = sqlDec.IsPositive ? (byte)1 : (byte)0;
			sqlDec.BinData.CopyTo(bin, 3);

			return bin;
		}

        public static String GetString(byte[] data, int iIndex, int nCount)
        {
 	        string str = Encoding.Unicode.GetString(data, iIndex, nCount);
			// Removes only trailing NUL characters, so the zero padding of fixed-size buffers is
			// stripped.
			return str.TrimEnd(new char[]{(char)0});
        }

		public static byte[] GetBytes(object objVal, OleDbType type)
		{
			byte[] result;
			// Each case unboxes objVal, so the boxed type must match exactly; a boxed int passed
			// for I8 throws InvalidCastException.
			switch(type)
			{
				case OleDbType.UI1:
					result = new byte[1];
					result[0] = (byte)objVal;
					break;
				case OleDbType.I2:
					result = BitConverter.GetBytes((short)objVal);
					break;
				case OleDbType.I4:
					result = BitConverter.GetBytes((int)objVal);
					break;
				case OleDbType.I8:
					result = BitConverter.GetBytes((long)objVal);
					break;
				case OleDbType.R4:
					result = BitConverter.GetBytes((float)objVal);
					break;
				case OleDbType.R8:
					result = BitConverter.GetBytes((double)objVal);
					break;
				case OleDbType.WSTR:
					result = Encoding.Unicode.GetBytes((string)objVal);
					break;
				case OleDbType.CY:
					// Currency is stored as a long scaled by 10000, and the cast truncates:
					// 1.23456m becomes 12345.6 and then 12345.
					if(objVal is decimal)
						result = BitConverter.GetBytes((long)((decimal)objVal * 10000));
					else
						result = BitConverter.GetBytes((long)((double)objVal * 10000));
					break;
				case OleDbType.GUID:
					result = SqlCeConvert.GetBytes((Guid)objVal);
					break;
				case OleDbType.DBTIMESTAMP:
					result = GetBytes((DateTime)objVal);
					break;
				case OleDbType.BYTES:
					// Returns the same array reference, or null when the value is not a byte
					// array.
					result = objVal as byte[];
					break;
				case OleDbType.NUMERIC:
					if(objVal is decimal)
						result = GetDbNumeric((decimal)objVal);
					else
						result = GetDbNumeric((double)objVal);
					break;
				case OleDbType.DECIMAL:
					result = GetBytes((decimal)objVal);
					break;
				case OleDbType.BOOL:
					// True is stored as a 2-byte -1, meaning all bits set, and false as 0.
					if((bool)objVal)
						result = BitConverter.GetBytes((short)-1);
					else
						result = BitConverter.GetBytes((short)0);
					break;
                default:
 					throw new InvalidCastException("Cannot convert type " + type.ToString());
            }
			return result;
		}

		/// <summary>
		/// Rounds the sum up to the next multiple of 4: 5 plus 6 gives 11, the remainder is 3, so
		/// the result is 12; 8 plus 0 stays 8.
		/// </summary>
		public static int AddOffset(int nCurrent, int nAdd)
		{
			int nAlign = 4;
			int nOff = nCurrent + nAdd;
			int nRem = nOff % nAlign;
			if(nRem != 0)
				nOff += (nAlign - nRem);

			return nOff;
		}
	}
}
