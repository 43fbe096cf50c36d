/*
 * Checks library rules that run without a device. These cover SQL type-name validation, how
 * DbColumnType keeps SqlDbType and type name in step, the byte layouts SqlCeConvert produces for
 * values, and how PipeMessage reads fields from a raw buffer in order.
 */
using System;
using Dallerex.Data;
using Dallerex.DesktopSqlCe;
using Xunit;

namespace Dallerex.Tests
{
	/// <summary>
	/// Rules of the library that need no device: type names, value byte layouts, message reading.
	/// </summary>
	public class LibraryRulesTests
	{
		/// <summary>
		/// Names are normalized before the check, so case and a space before the parenthesis don't
		/// matter. The limits shown are nvarchar up to 4000, no empty argument list and no varchar.
		/// </summary>
		[Theory]
		[InlineData("NVarChar (50)", true)]
		[InlineData("nvarchar(4000)", true)]
		[InlineData("nvarchar(4001)", false)]
		[InlineData("binary()", false)]
		[InlineData("uniqueidentifier", true)]
		[InlineData("varchar(10)", false)]
		[InlineData("numeric(5,0)", true)]
		public void SqlTypeNamesAreCheckedAfterNormalizing(string name, bool valid)
		{
			Assert.Equal(valid, SqlCeColumnType.IsValidSqlTypeName(name));
		}

		[Fact]
		public void ColumnTypesReadBackAsTheyWereSet()
		{
			// Setting SqlDbType sets the type name and argument count, and setting the name sets
			// SqlDbType back, even after switching away through another type.
			DbColumnType type = new DbColumnType();
			type.SqlDbType = System.Data.SqlDbType.VarBinary;
			Assert.Equal("varbinary", type.SqlTypeName);
			Assert.Equal(1, type.NumArgs);
			type.SqlDbType = System.Data.SqlDbType.NChar;
			Assert.Equal("nchar", type.SqlTypeName);
			type.SqlTypeName = "ntext";
			type.SqlTypeName = "nchar";
			Assert.Equal(System.Data.SqlDbType.NChar, type.SqlDbType);
			type.SqlTypeName = "image";
			type.SqlTypeName = "binary";
			Assert.Equal(System.Data.SqlDbType.Binary, type.SqlDbType);
		}

		[Fact]
		public void ValuesUseTheDeviceByteLayouts()
		{
			// The timestamp is 16 bytes, with the year as Int16 at offset 0, seconds at offset 10
			// and an Int32 fraction at 12. The fraction is 0 here although 123 ms were given.
			byte[] ts = SqlCeConvert.GetBytes(new DateTime(2024, 2, 29, 13, 45, 59, 123), OleDbType.DBTIMESTAMP);
			Assert.Equal(16, ts.Length);
			Assert.Equal(2024, BitConverter.ToInt16(ts, 0));
			Assert.Equal(59, BitConverter.ToInt16(ts, 10));
			Assert.Equal(0, BitConverter.ToInt32(ts, 12));

			Assert.Equal(new byte[] { 0xFF, 0xFF }, SqlCeConvert.GetBytes(true, OleDbType.BOOL));
			// CY holds the value times 10000 as Int64. 12.34567 times 10000 is 123456.7, which is
			// stored as 123456, so the extra digit is cut off rather than rounded.
			Assert.Equal(123456L, BitConverter.ToInt64(SqlCeConvert.GetBytes(12.34567m, OleDbType.CY), 0));

			// NUMERIC is 19 bytes. For -12.5 the byte at 1 is 1 and the byte at 2 is 0, and 125,
			// the digits with one decimal place, starts at offset 3.
			byte[] num = SqlCeConvert.GetBytes(-12.5m, OleDbType.NUMERIC);
			Assert.Equal(19, num.Length);
			Assert.Equal(1, num[1]);
			Assert.Equal(0, num[2]);
			Assert.Equal(125, BitConverter.ToInt32(num, 3));

			Guid g = Guid.NewGuid();
			Assert.Equal(g, new Guid(SqlCeConvert.GetBytes(g, OleDbType.GUID)));
			// A boxed int is not converted to a 2-byte I2 value; the call throws
			// InvalidCastException.
			Assert.Throws<InvalidCastException>(() => SqlCeConvert.GetBytes(5, OleDbType.I2));
		}

		[Fact]
		public void PipeMessageReadsPaddedStringsAndStopsAtTheEnd()
		{
			// The buffer holds an Int32 length of 6, then "abc" as 6 UTF-16 bytes padded to 8,
			// then Int32 77 at offset 12 and Int16 5 at offset 16, for 18 bytes in all. Reading 77
			// means ReadString skipped the padding. The next ReadInt32 would need bytes 16 to 19
			// but only two remain, so it returns 0 without moving, and ReadInt16 still finds 5.
			byte[] text = System.Text.Encoding.Unicode.GetBytes("abc\0");
			byte[] data = new byte[4 + 8 + 4 + 2];
			BitConverter.GetBytes(6).CopyTo(data, 0);
			Array.Copy(text, 0, data, 4, 6);
			BitConverter.GetBytes(77).CopyTo(data, 12);
			BitConverter.GetBytes((short)5).CopyTo(data, 16);

			PipeMessage msg = new PipeMessage((int)CommandCode.OleDbError, data);
			Assert.Equal("abc", msg.ReadString());
			Assert.Equal(77, msg.ReadInt32());
			Assert.Equal(0, msg.ReadInt32());
			Assert.Equal(5, msg.ReadInt16());
			Assert.Equal(CommandCode.OleDbError, msg.CommandCode);
		}
	}
}
