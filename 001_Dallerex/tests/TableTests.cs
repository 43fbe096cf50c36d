/*
 * Tests direct table access, where SqlCeTable.Open returns a SqlCeRowset on the table or one of
 * its indexes. A rowset supports seeks, bookmark moves and prepared-row inserts, updates and
 * deletes. The tests also cover SqlCeInsert, SqlCeTableAdapter in write-through mode and
 * SqlCeBatchInsert, which copies rows from a data reader or a rowset. NewDatabase runs its
 * statements on a fresh file, and Employees seeds four rows indexed on Dept then Id.
 */
using System;
using System.Collections.Generic;
using Dallerex.Data;
using Dallerex.DesktopSqlCe;
using Xunit;

namespace Dallerex.Tests
{
	/// <summary>
	/// Direct table access: table rowsets, seek, writes, SqlCeInsert and SqlCeBatchInsert.
	/// </summary>
	public class TableTests
	{
		static SqlCeDatabase NewDatabase(params string[] statements)
		{
			// The pipe stays open for the returned database and is not disposed here.
			SqlCeDatabase db = new SqlCeDatabase(TestDevice.Open(), @"\My Documents\" + Guid.NewGuid().ToString("N") + ".sdf");
			Assert.True(db.Create(false));
			SqlCeConnection conn = new SqlCeConnection(db);
			foreach (string strSql in statements)
				new SqlCeCommand(strSql, conn).ExecuteNonQuery();
			return db;
		}

		static SqlCeDatabase Employees()
		{
			// In IX_Dept order the rows are (A,2), (B,1), (B,3), (C,4).
			return NewDatabase("CREATE TABLE Emp (Id int NOT NULL, Dept nvarchar(10), Name nvarchar(20))",
				"CREATE INDEX IX_Dept ON Emp (Dept, Id)",
				"INSERT INTO Emp VALUES (1, 'B', 'Bea')", "INSERT INTO Emp VALUES (2, 'A', 'Al')",
				"INSERT INTO Emp VALUES (3, 'B', 'Bo')", "INSERT INTO Emp VALUES (4, 'C', 'Cy')");
		}

		[Fact]
		public void TableOnAnIndexIsReadInIndexOrderAndSeeks()
		{
			SqlCeRowset rs = new SqlCeTable(Employees(), "Emp").Open("IX_Dept");
			Assert.True(rs.HasBookmark);
			// The index gives two seek columns, Dept and Id.
			Assert.Equal(2, rs.SeekColumns.Count);
			Assert.Equal(4, rs.RowCount);
			List<string> names = new List<string>();
			for (bool b = rs.MoveFirst(); b; b = rs.MoveNext())
				names.Add(rs.GetString("Name"));
			Assert.Equal(new[] { "Al", "Bea", "Bo", "Cy" }, names);

			// Full key (B,3) lands on Id 3, and partial key B lands on the first B row, Id 1.
			// LastEqual B gives Id 3, and After (B,3) gives (C,4). BeforeEqual (B,2) finds no
			// exact match and takes (B,1), the last key below it, and Before B gives (A,2). A
			// missing key or a null key returns false.
			Assert.True(rs.Seek(DbSeekOptions.FirstEqual, new object[] { "B", 3 }));
			Assert.Equal("Bo", rs.GetString("Name"));
			Assert.True(rs.Seek(DbSeekOptions.FirstEqual, new object[] { "B" }));
			Assert.Equal("Bea", rs.GetString("Name"));
			Assert.True(rs.MoveNext());
			Assert.Equal("Bo", rs.GetString("Name"));
			Assert.True(rs.Seek(DbSeekOptions.LastEqual, new object[] { "B" }));
			Assert.Equal("Bo", rs.GetString("Name"));
			Assert.True(rs.Seek(DbSeekOptions.After, new object[] { "B", 3 }));
			Assert.Equal("Cy", rs.GetString("Name"));
			Assert.True(rs.Seek(DbSeekOptions.BeforeEqual, new object[] { "B", 2 }));
			Assert.Equal("Bea", rs.GetString("Name"));
			Assert.True(rs.Seek(DbSeekOptions.Before, new object[] { "B" }));
			Assert.Equal("Al", rs.GetString("Name"));
			Assert.False(rs.Seek(DbSeekOptions.FirstEqual, new object[] { "Z" }));
			Assert.False(rs.Seek(DbSeekOptions.FirstEqual, new object[] { null }));
			rs.Close();
		}

		[Fact]
		public void OpeningAMissingTableOrIndexRaisesTheDeviceError()
		{
			SqlCeDatabase db = Employees();
			Assert.Throws<SqlCeException>(() => new SqlCeTable(db, "Nope").Open());
			SqlCeException e = Assert.Throws<SqlCeException>(() => new SqlCeTable(db, "Emp").Open("IX_None"));
			Assert.Contains("IX_None", e.Message);
		}

		[Fact]
		public void RowsetInsertsUpdatesAndDeletesRowsByBookmark()
		{
			SqlCeDatabase db = Employees();
			SqlCeRowset rs = new SqlCeTable(db, "Emp").Open();
			// Ordinals start at 1 for Id and 3 for Name, with the bookmark at ordinal 0. Dept is
			// left unset and is stored as null.
			rs.PrepareRow();
			rs.SetValue(1, 5);
			rs.SetValue(3, "Di");
			Assert.True(rs.Insert());
			// GetRowData reloads the current row after Insert, so IsNull and the bookmark read the
			// row just written.
			rs.GetRowData();
			Assert.True(rs.IsNull(2));
			uint bm = Convert.ToUInt32(rs.GetValue(0));

			Assert.True(rs.MoveFirst());
			Assert.True(rs.MoveToBookmark(bm));
			Assert.Equal("Di", rs.GetString("Name"));
			rs.PrepareRow();
			rs.SetValue(2, "Dx");
			// A size of 2 bytes holds one UTF-16 character, so "Dx" is stored as "D".
			Assert.True(rs.SetColumnSize("Dept", 2));
			Assert.True(rs.Update());
			Assert.Equal("D", new SqlCeCommand("SELECT Dept FROM Emp WHERE Id = 5", new SqlCeConnection(db)).ExecuteScalar());

			Assert.True(rs.MoveToBookmark(bm));
			Assert.True(rs.Delete());
			// Once the row is deleted, its bookmark no longer moves, and Delete and Update return
			// false instead of throwing. RowCount is back to 4 after five rows minus one.
			Assert.False(rs.MoveToBookmark(bm));
			Assert.False(rs.Delete());
			rs.PrepareRow();
			Assert.False(rs.Update());
			Assert.Equal(4, rs.RowCount);
			rs.Close();
		}

		[Fact]
		public void SqlCeInsertAddsRowsAndReportsFailures()
		{
			SqlCeDatabase db = NewDatabase("CREATE TABLE P (Id int NOT NULL PRIMARY KEY, Name nvarchar(20))");
			SqlCeInsert insert = new SqlCeInsert(db);
			insert.Open("P");
			insert.SetValue(1, 1);
			insert.SetValue("Name", "one");
			// SetValue takes an ordinal or a column name. A repeated key 1 throws with the
			// device's UNIQUE message, and the first row stays in place.
			insert.Insert();
			insert.SetValue(1, 1);
			SqlCeException e = Assert.Throws<SqlCeException>(() => insert.Insert());
			Assert.Contains("UNIQUE", e.Message);
			insert.Close();
			Assert.Equal("one", new SqlCeCommand("SELECT Name FROM P", new SqlCeConnection(db)).ExecuteScalar());
		}

		[Fact]
		public void TableAdapterWritesThroughAndReadsBackTheDeviceValues()
		{
			// Item.Status defaults to 'N' and must match a Kind code, which row 1 relies on.
			SqlCeDatabase db = NewDatabase("CREATE TABLE Kind (Code nchar(1) NOT NULL PRIMARY KEY)", "INSERT INTO Kind VALUES ('N')",
				"CREATE TABLE Item (Id int NOT NULL PRIMARY KEY, Name nvarchar(20), Status nchar(1) DEFAULT 'N', "
				+ "CONSTRAINT FK_Item_Kind FOREIGN KEY (Status) REFERENCES Kind (Code))",
				"INSERT INTO Item (Id, Name) VALUES (1, 'first')");
			SqlCeTable item = new SqlCeTable(db, "Item");
			SqlCeTableAdapter adapter = new SqlCeTableAdapter(item);
			// In write-through mode Update writes each change at once and reads the device's
			// values back, so the added row receives the default Status and a bookmark in the "*"
			// column.
			adapter.UpdateMode = SqlCeTableAdapterUpdateMode.WriteThrough;
			System.Data.DataTable t = new System.Data.DataTable("Item");
			adapter.Fill(t);
			Assert.Equal(1, t.Rows.Count);
			Assert.Equal("N", t.Rows[0]["Status"]);
			// After Fill, the table's foreign keys are available without an explicit schema load.
			Assert.Equal("Code", item.ForeignKeys["FK_Item_Kind"].PKColumns[0].Name);

			System.Data.DataRow added = t.NewRow();
			added["Id"] = 2;
			added["Name"] = "second";
			t.Rows.Add(added);
			t.Rows[0]["Name"] = "one";
			adapter.Update(t);
			Assert.Equal("N", added["Status"]);
			Assert.NotEqual(DBNull.Value, added["*"]);

			// Deleting the added row and updating again removes it from the device, leaving only
			// row 1, now named "one".
			added.Delete();
			adapter.Update(t);
			SqlCeConnection conn = new SqlCeConnection(db);
			Assert.Equal(1, new SqlCeCommand("SELECT COUNT(*) FROM Item", conn).ExecuteScalar());
			Assert.Equal("one", new SqlCeCommand("SELECT Name FROM Item WHERE Id = 1", conn).ExecuteScalar());

			// FillSchema makes the identity read-only; the device's value still comes back
			new SqlCeCommand("CREATE TABLE Seq (No int IDENTITY(10,5) NOT NULL, Name nvarchar(20))", conn).ExecuteNonQuery();
			SqlCeTableAdapter seq = new SqlCeTableAdapter(db, "Seq");
			seq.UpdateMode = SqlCeTableAdapterUpdateMode.WriteThrough;
			System.Data.DataTable s = seq.FillSchema(new System.Data.DataTable());
			System.Data.DataRow row = s.NewRow();
			row["Name"] = "x";
			s.Rows.Add(row);
			// Update reports one row. The row ends Unchanged and holds the device's identity
			// value, the seed 10.
			Assert.Equal(1, seq.Update(s));
			Assert.Equal(System.Data.DataRowState.Unchanged, row.RowState);
			Assert.Equal(10, row["No"]);
		}

		[Theory]
		[InlineData(SqlCeReportError.Sync)]
		[InlineData(SqlCeReportError.Defer)]
		public void BatchInsertReportsEachRowWithOneFailing(SqlCeReportError mode)
		{
			SqlCeDatabase db = NewDatabase("CREATE TABLE Src (Id int, Name nvarchar(20))",
				"INSERT INTO Src VALUES (1, 'a')", "INSERT INTO Src VALUES (1, 'dup')", "INSERT INTO Src VALUES (2, 'b')",
				"CREATE TABLE Tgt (Id int NOT NULL PRIMARY KEY, Name nvarchar(20))");
			SqlCeConnection conn = new SqlCeConnection(db);
			List<Exception> results = new List<Exception>();
			SqlCeBatchInsert batch = new SqlCeBatchInsert(db);
			batch.ReportError = mode;
			batch.RowInserted += (s, e) => results.Add(e.Exception);
			batch.Open("Tgt");
			// Ordered by Name the rows are (1,a), (2,b), (1,dup), so the third repeats key 1.
			// Every row raises RowInserted with a null exception on success, and only 2 rows land.
			// No messages are left pending on the pipe in either error mode.
			batch.Execute(new SqlCeCommand("SELECT Id, Name FROM Src ORDER BY Name", conn).ExecuteReader());
			batch.Close();
			Assert.Equal(3, results.Count);
			Assert.Null(results[0]);
			Assert.Contains("UNIQUE", results[2].Message);
			Assert.Equal(2, new SqlCeCommand("SELECT COUNT(*) FROM Tgt", conn).ExecuteScalar());
			Assert.Equal(0, db.GetPipe().MessageCount);
		}

		[Fact]
		public void WritesToARowDeletedBehindTheTableRaiseTheDeviceError()
		{
			SqlCeDatabase db = NewDatabase("CREATE TABLE Item (Id int NOT NULL PRIMARY KEY, Name nvarchar(20))",
				"INSERT INTO Item VALUES (1, 'first')", "INSERT INTO Item VALUES (2, 'second')");
			SqlCeConnection conn = new SqlCeConnection(db);
			SqlCeTableAdapter adapter = new SqlCeTableAdapter(db, "Item");
			System.Data.DataTable t = new System.Data.DataTable("Item");
			adapter.Fill(t);
			// The row is deleted behind the adapter, so updating Id 1 raises the device error.
			new SqlCeCommand("DELETE FROM Item WHERE Id = 1", conn).ExecuteNonQuery();
			t.Rows[0]["Name"] = "one";
			Assert.Throws<SqlCeException>(() => adapter.Update(t));

			SqlCeRowset rs = new SqlCeTable(db, "Item").Open();
			Assert.True(rs.MoveFirst());
			// With every row deleted under the rowset's position, Update and Delete return false
			// rather than throwing.
			new SqlCeCommand("DELETE FROM Item", conn).ExecuteNonQuery();
			rs.PrepareRow();
			rs.SetValue(2, "two");
			Assert.False(rs.Update());
			Assert.False(rs.Delete());
			rs.Close();
		}

		[Fact]
		public void BatchInsertCopiesTheRowsOfATableOrCommandRowset()
		{
			SqlCeDatabase db = NewDatabase("CREATE TABLE Src (Id int, Name nvarchar(20))",
				"INSERT INTO Src VALUES (1, 'a')", "INSERT INTO Src VALUES (2, 'b')", "CREATE TABLE Tgt (Id int, Name nvarchar(20))");
			SqlCeConnection conn = new SqlCeConnection(db);
			SqlCeBatchInsert batch = new SqlCeBatchInsert(db);
			batch.Open("Tgt");
			// Execute accepts both a table rowset and a command's rowset. Both copies come from
			// Src, so each source row matches twice in the join, 4 in all.
			batch.Execute(new SqlCeTable(db, "Src").Open());
			batch.Execute(new SqlCeCommand("SELECT Id, Name FROM Src", conn).ExecuteReader().Rowset);
			batch.Close();
			Assert.Equal(4, new SqlCeCommand("SELECT COUNT(*) FROM Tgt JOIN Src ON Tgt.Id = Src.Id AND Tgt.Name = Src.Name", conn).ExecuteScalar());

			SqlCeRowset rs = new SqlCeCommand("SELECT Id, Name FROM Src ORDER BY Id", conn).ExecuteReader().Rowset;
			Assert.True(rs.MoveFirst());
			object[] values = new object[2];
			// GetValues fills the array and returns the number of values, with Id boxed as int and
			// Name as string.
			Assert.Equal(2, rs.GetValues(values));
			Assert.Equal(new object[] { 1, "a" }, values);
			rs.Close();
		}
	}
}
