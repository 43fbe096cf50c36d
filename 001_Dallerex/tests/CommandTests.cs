/*
 * Tests the SQL side of the library against the shared test device folder. They cover creating and
 * opening database files, typed and untyped parameters, data readers in three modes, schema
 * tables, a data adapter with a command builder, transactions, and the error messages the device
 * returns. Most tests start from NewDatabase, which gives each test its own uniquely named .sdf
 * file, so tests share only the process-wide device folder. Connections stay bound to the pipe
 * opened for them and are not closed at the end of a test.
 */
using System;
using System.Data;
using System.IO;
using Dallerex.Data;
using Dallerex.DesktopSqlCe;
using Xunit;

namespace Dallerex.Tests
{
	/// <summary>
	/// Databases, SQL with parameters, readers, adapters, transactions and device errors.
	/// </summary>
	public class CommandTests
	{
		/// <summary>
		/// Opens a fresh pipe, creates a new database file on it and returns a connection bound to
		/// that database; the pipe is not disposed because the connection keeps using it. A null
		/// strSql skips the setup statement.
		/// </summary>
		static SqlCeConnection NewDatabase(string strSql)
		{
			Pipe pipe = TestDevice.Open();
			SqlCeDatabase db = new SqlCeDatabase(pipe, @"\My Documents\" + Guid.NewGuid().ToString("N") + ".sdf");
			// Create(false) returns false when the file already exists, so a true result means the
			// GUID name was unused.
			Assert.True(db.Create(false));
			SqlCeConnection conn = new SqlCeConnection(db);
			if (strSql != null)
				new SqlCeCommand(strSql, conn).ExecuteNonQuery();
			return conn;
		}

		/// <summary>
		/// Builds a parameter with an explicit SqlDbType, so the type is fixed rather than inferred
		/// as it is for the name-and-value constructor used later.
		/// </summary>
		static SqlCeParameter Param(string strName, SqlDbType type, object value)
		{
			SqlCeParameter param = new SqlCeParameter(strName, type);
			param.Value = value;
			return param;
		}

		[Fact]
		public void DatabaseIsCreatedThenOpenedByConnectionString()
		{
			string strFile = @"\My Documents\Opened" + Guid.NewGuid().ToString("N") + ".sdf";
			using (Pipe pipe = TestDevice.Open())
			{
				SqlCeDatabase db = new SqlCeDatabase(pipe, strFile);
				Assert.True(db.Create(false));
				Assert.True(db.IsOpen);
				// A newly created database reports major version 3.
				Assert.Equal(3, db.MajorVersion);
				// A second database object on the same pipe and path cannot create the file again
				// and returns false instead of throwing.
				Assert.False(new SqlCeDatabase(pipe, strFile).Create(false));
				db.Close();
			}
			// Substring(14) strips the 14-character "\My Documents\" prefix, which maps the device
			// path onto the matching file under TestDevice.Dir.
			Assert.True(File.Exists(Path.Combine(TestDevice.Dir, "My Documents", strFile.Substring(14))));

			// a new string leaves nothing of the previous one (here a socket on a port that fails)
			SqlCeConnection conn = new SqlCeConnection("Data Source=" + strFile + ";dssce:ip=127.0.0.1;dssce:port=0");
			// If the earlier ip and port 0 settings survived this assignment, Open would try the
			// failing socket; it succeeds only because the new string replaces them completely.
			conn.ConnectionString = "Data Source=" + strFile;
			conn.Open();
			Assert.Equal(ConnectionState.Open, conn.State);
			conn.Close();
			Assert.Equal(ConnectionState.Closed, conn.State);
		}

		[Fact]
		public void OpeningAMissingFileFails()
		{
			// No database or pipe was set up for this file, so Open fails with
			// InvalidOperationException rather than a SqlCeException from the device.
			SqlCeConnection conn = new SqlCeConnection(@"Data Source=\My Documents\Missing.sdf");
			Assert.Throws<InvalidOperationException>(() => conn.Open());
		}

		[Fact]
		public void TypedParametersOfEachKindReadBackEqual()
		{
			// One column per supported type, so a single row round-trips every kind of value.
			SqlCeConnection conn = NewDatabase("CREATE TABLE V (i int, s nvarchar(20), nt ntext, b bit, d datetime, m money, f float, g uniqueidentifier, img image, n numeric(10,2))");
			Guid g = Guid.NewGuid();
			DateTime d = new DateTime(2024, 2, 29, 13, 45, 59);
			// At 5000 characters the string exceeds the nvarchar limit of 4000 checked in
			// LibraryRulesTests, so it has to travel as long ntext data.
			string strLong = new string('x', 5000);
			SqlCeCommand insert = new SqlCeCommand("INSERT INTO V VALUES (@i, @s, @nt, @b, @d, @m, @f, @g, @img, @n)", conn);
			insert.Parameters.Add(Param("@i", SqlDbType.Int, 42));
			insert.Parameters.Add(Param("@s", SqlDbType.NVarChar, "héllo"));
			insert.Parameters.Add(Param("@nt", SqlDbType.NText, strLong));
			insert.Parameters.Add(Param("@b", SqlDbType.Bit, true));
			insert.Parameters.Add(Param("@d", SqlDbType.DateTime, d));
			// 12.3456 has exactly four decimals, which is what money keeps (CY stores value times
			// 10000), so it reads back unchanged.
			insert.Parameters.Add(Param("@m", SqlDbType.Money, 12.3456m));
			insert.Parameters.Add(Param("@f", SqlDbType.Float, 0.125));
			insert.Parameters.Add(Param("@g", SqlDbType.UniqueIdentifier, g));
			insert.Parameters.Add(Param("@img", SqlDbType.Image, new byte[] { 1, 2, 0, 255 }));
			insert.Parameters.Add(Param("@n", SqlDbType.Decimal, -1234.5m));
			Assert.Equal(1, insert.ExecuteNonQuery());

			// BETWEEN includes both bounds, and d itself is the upper bound, so the row matches
			// only if the stored datetime equals d exactly.
			SqlCeCommand select = new SqlCeCommand("SELECT i, s, nt, b, d, m, f, g, img, n FROM V WHERE g = @g AND d BETWEEN @from AND @to", conn);
			select.Parameters.Add(Param("@g", SqlDbType.UniqueIdentifier, g));
			select.Parameters.Add(Param("@from", SqlDbType.DateTime, d.AddDays(-1)));
			select.Parameters.Add(Param("@to", SqlDbType.DateTime, d));
			SqlCeDataReader reader = select.ExecuteReader();
			Assert.True(reader.Read());
			Assert.Equal(42, reader.GetInt32(0));
			Assert.Equal("héllo", reader.GetString(1));
			Assert.Equal(strLong, reader.GetString(2));
			Assert.True(reader.GetBoolean(3));
			Assert.Equal(d, reader.GetDateTime(4));
			// The money column is read back through GetDouble, which gives 12.3456 as a double.
			Assert.Equal(12.3456, reader.GetDouble(5));
			Assert.Equal(0.125, reader.GetDouble(6));
			Assert.Equal(g, reader.GetGuid(7));
			// Image data comes back from GetValue as a byte array; the 0 and 255 bytes show that
			// neither end of the byte range is lost.
			Assert.Equal(new byte[] { 1, 2, 0, 255 }, (byte[])reader.GetValue(8));
			Assert.Equal(-1234.5m, reader.GetDecimal(9));
			Assert.Equal(typeof(DateTime), reader.GetFieldType(4));
			Assert.False(reader.Read());
			reader.Close();
		}

		[Fact]
		public void UntypedParameterComparedWithAnIntColumnAndScalar()
		{
			SqlCeConnection conn = NewDatabase("CREATE TABLE T (Id int, Status nchar(1))");
			new SqlCeCommand("INSERT INTO T VALUES (1, 'N')", conn).ExecuteNonQuery();
			new SqlCeCommand("INSERT INTO T VALUES (2, 'N')", conn).ExecuteNonQuery();
			SqlCeCommand update = new SqlCeCommand("UPDATE T SET Status = 'F' WHERE Id = @TEID", conn);
			// This constructor takes a name and a value but no type, so the parameter's type has
			// to be inferred before it can be compared with the int Id column.
			update.Parameters.Add(new SqlCeParameter("@TEID", 2));
			Assert.Equal(1, update.ExecuteNonQuery());
			// Assert.Equal compares against a boxed object here, so COUNT(*) must come back as a
			// boxed Int32 for this to pass.
			Assert.Equal(2, new SqlCeCommand("SELECT COUNT(*) FROM T", conn).ExecuteScalar());
			Assert.Equal("F", new SqlCeCommand("SELECT Status FROM T WHERE Id = 2", conn).ExecuteScalar());
		}

		[Fact]
		public void ParameterInfoReportsTheInferredTypes()
		{
			SqlCeConnection conn = NewDatabase("CREATE TABLE P (Id int, Name nvarchar(40), Born datetime, Note ntext)");
			// Parameter order follows the text: note, name, from, to, a, b, x, which gives 7 in
			// all. Each type is taken from what the parameter is compared with: Note is ntext
			// (WSTR, long), Name is nvarchar(40) (size 40), Born is datetime (DBTIMESTAMP), and Id
			// and the literal 1 are both I4.
			SqlCeCmd2 cmd = new SqlCeCmd2(conn.SqlCeDatabase, "UPDATE P SET Note = @note WHERE Name = @name AND Born BETWEEN @from AND @to AND Id IN (@a, @b) AND @x = 1");
			Assert.Equal(7, cmd.GetParameterInfo());
			Assert.Equal(OleDbType.WSTR, cmd.Parameters[0].SqlCeColumnType.OleDbType);
			Assert.True(cmd.Parameters[0].SqlCeColumnType.IsLong);
			Assert.Equal("@name", cmd.Parameters[1].ParameterName);
			Assert.Equal(40, cmd.Parameters[1].Size);
			Assert.Equal(OleDbType.DBTIMESTAMP, cmd.Parameters[3].SqlCeColumnType.OleDbType);
			Assert.Equal(OleDbType.I4, cmd.Parameters[5].SqlCeColumnType.OleDbType);
			Assert.Equal(OleDbType.I4, cmd.Parameters[6].SqlCeColumnType.OleDbType);

			// Changing CommandText on the same command re-runs inference, and the device's error
			// message for the missing table reaches the caller unchanged.
			cmd.CommandText = "UPDATE Nowhere SET x = @x";
			Assert.Equal("no such table: Nowhere", Assert.Throws<SqlCeException>(() => cmd.GetParameterInfo()).Message);
		}

		[Theory]
		[InlineData(SqlCeDataReaderMode.Row)]
		[InlineData(SqlCeDataReaderMode.Bulk)]
		[InlineData(SqlCeDataReaderMode.Buffered)]
		public void ReaderReturnsAllRowsInEachMode(SqlCeDataReaderMode mode)
		{
			SqlCeConnection conn = NewDatabase("CREATE TABLE R (Id int, Name nvarchar(10))");
			for (int i = 1; i <= 3; i++)
				new SqlCeCommand("INSERT INTO R VALUES (" + i + ", 'n" + i + "')", conn).ExecuteNonQuery();
			SqlCeDataReader reader = new SqlCeCommand("SELECT Id, Name, Id * 2 AS Twice FROM R ORDER BY Id", conn).ExecuteReader();
			// Mode is set after ExecuteReader and before the first Read; each mode must yield the
			// same three rows.
			reader.Mode = mode;
			Assert.Equal(3, reader.FieldCount);
			Assert.Equal("Twice", reader.GetName(2));
			int n = 0;
			while (reader.Read())
			{
				n++;
				// "ID" differs in case from the column "Id", so GetOrdinal must match names
				// case-insensitively.
				Assert.Equal(n, reader.GetInt32(reader.GetOrdinal("ID")));
				Assert.Equal("n" + n, reader.GetString(1));
				// The computed column Id * 2 comes back as a boxed int, so for row 3 GetValue(2)
				// equals 6.
				Assert.Equal(2 * n, reader.GetValue(2));
			}
			Assert.Equal(3, n);
			// Once the reader is past the last row, further Read calls keep returning false.
			Assert.False(reader.Read());
			reader.Close();
		}

		[Fact]
		public void SchemaTableNamesBaseColumnsAndExpressions()
		{
			SqlCeConnection conn = NewDatabase("CREATE TABLE S (Id int NOT NULL PRIMARY KEY, Name nvarchar(30))");
			SqlCeDataReader reader = new SqlCeCommand("SELECT Id, Name, Id + 1 AS Next FROM S", conn).ExecuteReader();
			DataTable schema = reader.GetSchemaTable();
			reader.Close();
			Assert.Equal(3, schema.Rows.Count);
			Assert.Equal("Name", schema.Rows[1]["ColumnName"]);
			// ColumnSize is taken from the declared nvarchar(30).
			Assert.Equal(30, schema.Rows[1]["ColumnSize"]);
			Assert.Equal("S", schema.Rows[1]["BaseTableName"]);
			Assert.Equal(true, schema.Rows[0]["IsKey"]);
			// The expression column Id + 1 has no base table, so BaseTableName is an empty string
			// rather than DBNull.
			Assert.Equal("", schema.Rows[2]["BaseTableName"]);
		}

		[Fact]
		public void AdapterFillsAndUpdatesThroughTheCommandBuilder()
		{
			SqlCeConnection conn = NewDatabase("CREATE TABLE A (Id int NOT NULL PRIMARY KEY, Name nvarchar(20) NOT NULL, Amount money NOT NULL)");
			new SqlCeCommand("INSERT INTO A VALUES (1, 'one', 1.5)", conn).ExecuteNonQuery();
			new SqlCeCommand("INSERT INTO A VALUES (2, 'two', 2.5)", conn).ExecuteNonQuery();

			SqlCeDataAdapter adapter = new SqlCeDataAdapter("SELECT Id, Name, Amount FROM A", conn);
			// The builder derives insert, update and delete commands for the adapter from its
			// SELECT and the primary key on Id.
			SqlCeCommandBuilder builder = new SqlCeCommandBuilder(adapter);
			DataSet ds = new DataSet();
			adapter.Fill(ds, "A");
			DataTable t = ds.Tables["A"];
			Assert.Equal(2, t.Rows.Count);
			Assert.Equal("two", t.Rows[1]["Name"]);

			// Three pending changes go through one Update: row 1 renamed, row 2 deleted and row 3
			// added. That leaves rows 1 and 3, so the count afterwards is 2.
			t.Rows[0]["Name"] = "uno";
			t.Rows[1].Delete();
			t.Rows.Add(3, "three", 3.25m);
			adapter.Update(ds, "A");

			Assert.Equal("uno", new SqlCeCommand("SELECT Name FROM A WHERE Id = 1", conn).ExecuteScalar());
			Assert.Equal(2, new SqlCeCommand("SELECT COUNT(*) FROM A", conn).ExecuteScalar());
			// Money reads back through ExecuteScalar as a double, 3.25.
			Assert.Equal(3.25, new SqlCeCommand("SELECT Amount FROM A WHERE Id = 3", conn).ExecuteScalar());

			// a builder moved to another adapter no longer builds this one's commands
			builder.DataAdapter = new SqlCeDataAdapter("SELECT Id, Name FROM A", conn);
			t.Rows[0]["Name"] = "eins";
			// With the builder moved away, this adapter has no update command for the modified
			// row, so Update throws InvalidOperationException.
			Assert.Throws<InvalidOperationException>(() => adapter.Update(ds, "A"));
		}

		[Fact]
		public void AdapterOnAClosedConnectionFillsAgainAfterItClosesThePipe()
		{
			SqlCeConnection setup = NewDatabase("CREATE TABLE F (Id int)");
			new SqlCeCommand("INSERT INTO F VALUES (7)", setup).ExecuteNonQuery();
			string strFile = setup.SqlCeDatabase.FileName;
			// The setup connection is closed first, so the later connection-string connection
			// opens the file on its own.
			setup.Close();

			// This connection is built from a string and never opened explicitly; Fill opens it
			// and closes it again, which is why the pipe is closed afterwards and the second Fill
			// must reopen it.
			SqlCeConnection conn = new SqlCeConnection("Data Source=" + strFile);
			SqlCeDataAdapter adapter = new SqlCeDataAdapter("SELECT Id FROM F", conn);
			DataSet ds = new DataSet();
			adapter.Fill(ds, "F");
			Assert.False(conn.Pipe.IsOpen);
			adapter.Fill(ds, "G");
			Assert.Equal(7, ds.Tables["G"].Rows[0]["Id"]);
		}

		[Fact]
		public void RolledBackTransactionLeavesNoRows()
		{
			SqlCeConnection conn = NewDatabase("CREATE TABLE X (Id int)");
			// Commands on conn are not given the transaction, yet they run inside it, so
			// BeginTransaction affects every command on the connection.
			SqlCeTransaction tx = conn.BeginTransaction();
			new SqlCeCommand("INSERT INTO X VALUES (1)", conn).ExecuteNonQuery();
			tx.Rollback();
			Assert.Equal(0, new SqlCeCommand("SELECT COUNT(*) FROM X", conn).ExecuteScalar());

			tx = conn.BeginTransaction();
			new SqlCeCommand("INSERT INTO X VALUES (2)", conn).ExecuteNonQuery();
			tx.Commit();
			// A transaction that has already been committed throws SqlCeException on a second
			// Commit.
			Assert.Throws<SqlCeException>(() => tx.Commit());
			Assert.Equal(1, new SqlCeCommand("SELECT COUNT(*) FROM X", conn).ExecuteScalar());
		}

		[Fact]
		public void TwoDatabasesOnOnePipeKeepTheirOwnTablesAndTransactions()
		{
			SqlCeConnection conn1 = NewDatabase("CREATE TABLE One (Id int IDENTITY(1,1))");
			// The second database shares conn1's pipe, so each database is told apart by its own
			// file and server.
			SqlCeDatabase db2 = new SqlCeDatabase(conn1.Pipe, @"\My Documents\" + Guid.NewGuid().ToString("N") + ".sdf");
			Assert.True(db2.Create(false));
			SqlCeConnection conn2 = new SqlCeConnection(db2);
			new SqlCeCommand("CREATE TABLE Two (Id int)", conn2).ExecuteNonQuery();
			// GetTableNames lists only the tables of the database it is called on, not those of
			// the other file on the same pipe.
			Assert.Equal(new[] { "One" }, conn1.SqlCeDatabase.GetTableNames());

			new SqlCeCommand("INSERT INTO Two VALUES (1)", conn2).ExecuteNonQuery();
			// conn1's rollback and commit cover only One. Two gets 1 and 2 whatever happens to
			// conn1's transaction, so the sums are 2 for One and 1 + 2 = 3 for Two.
			SqlCeTransaction tx = conn1.BeginTransaction();
			new SqlCeCommand("INSERT INTO One VALUES (1)", conn1).ExecuteNonQuery();
			tx.Rollback();
			tx = conn1.BeginTransaction();
			new SqlCeCommand("INSERT INTO One VALUES (2)", conn1).ExecuteNonQuery();
			new SqlCeCommand("INSERT INTO Two VALUES (2)", conn2).ExecuteNonQuery();
			tx.Commit();
			Assert.Equal(2, new SqlCeCommand("SELECT SUM(Id) FROM One", conn1).ExecuteScalar());
			Assert.Equal(3, new SqlCeCommand("SELECT SUM(Id) FROM Two", conn2).ExecuteScalar());
			// AlterIdentity returns true when the named column is an identity column.
			Assert.True(conn1.SqlCeDatabase.AlterIdentity("One", "Id", 1, 1));
		}

		[Fact]
		public void BadStatementsRaiseTheDeviceMessage()
		{
			SqlCeConnection conn = NewDatabase("CREATE TABLE E (Id int PRIMARY KEY)");
			// Each failure surfaces as a SqlCeException carrying the device's own message text,
			// for unknown tables and columns, syntax errors and key violations alike.
			SqlCeException e = Assert.Throws<SqlCeException>(() => new SqlCeCommand("SELECT * FROM Nowhere", conn).ExecuteReader());
			Assert.Equal("no such table: Nowhere", e.Message);
			e = Assert.Throws<SqlCeException>(() => new SqlCeCommand("SELEKT 1", conn).ExecuteNonQuery());
			Assert.Contains("syntax error", e.Message);
			new SqlCeCommand("INSERT INTO E VALUES (1)", conn).ExecuteNonQuery();
			e = Assert.Throws<SqlCeException>(() => new SqlCeCommand("INSERT INTO E VALUES (1)", conn).ExecuteNonQuery());
			Assert.Contains("UNIQUE constraint failed", e.Message);
			e = Assert.Throws<SqlCeException>(() => new SqlCeCommand("SELECT \"Nope\" FROM E", conn).ExecuteReader());
			Assert.Equal("no such column: Nope", e.Message);
		}
	}
}
