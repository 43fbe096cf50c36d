/*
 * Tests schema work through the device on databases that share one pipe per test-class instance:
 * schema loading, renames, DDL builders, identity changes, table copy and repair. NewDatabase
 * creates a file, records it for Dispose and seeds Customer and Orders with a primary key, an
 * identity, a cascading foreign key, a descending index and rows. Run and Scalar send SQL through
 * a new connection each call, and Load reloads the database schema before a table's own schema, so
 * it picks up renames and drops made since.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using Dallerex.DesktopSqlCe;
using Xunit;

namespace Dallerex.Tests
{
	/// <summary>
	/// Schema, renames, the DDL builders, identity, table copy and repair through the device.
	/// </summary>
	public class SchemaTests : IDisposable
	{
		const string Customers = "CREATE TABLE Customer (Id int NOT NULL CONSTRAINT PK_Customer PRIMARY KEY, Name nvarchar(40) NOT NULL)";
		/// <summary>
		/// IDENTITY(10,2) gives the two seeded orders the OrderIds 10 and 12. The foreign key
		/// cascades deletes from Customer.
		/// </summary>
		const string Orders = "CREATE TABLE Orders (OrderId int IDENTITY(10,2) NOT NULL, CustomerId int, Amount money, "
			+ "CONSTRAINT PK_Orders PRIMARY KEY (OrderId), "
			+ "CONSTRAINT FK_Orders_Customer FOREIGN KEY (CustomerId) REFERENCES Customer (Id) ON DELETE CASCADE)";

		/// <summary>
		/// xUnit creates a new instance for each test, so every test gets its own pipe, which
		/// Dispose releases after the databases that use it.
		/// </summary>
		readonly Pipe m_pipe = TestDevice.Open();
		readonly List<SqlCeDatabase> m_dbs = new List<SqlCeDatabase>();

		public void Dispose()
		{
			foreach (SqlCeDatabase db in m_dbs)
				db.Dispose();
			m_pipe.Dispose();
		}

		SqlCeDatabase NewDatabase(string strFile)
		{
			SqlCeDatabase db = new SqlCeDatabase(m_pipe, strFile);
			m_dbs.Add(db);
			Assert.True(db.Create(false));
			// The two orders get OrderId 10 with amount 5 and OrderId 12 with amount 7.5, both for
			// customer 1.
			Run(db, Customers, Orders, "CREATE INDEX IX_Amount ON Orders (Amount DESC)",
				"INSERT INTO Customer VALUES (1, 'Ann')", "INSERT INTO Orders (CustomerId, Amount) VALUES (1, 5)",
				"INSERT INTO Orders (CustomerId, Amount) VALUES (1, 7.5)");
			return db;
		}

		static void Run(SqlCeDatabase db, params string[] sql)
		{
			SqlCeConnection conn = new SqlCeConnection(db);
			foreach (string s in sql)
				using (SqlCeCommand cmd = new SqlCeCommand(s, conn))
					cmd.ExecuteNonQuery();
		}

		static object Scalar(SqlCeDatabase db, string sql)
		{
			using (SqlCeCommand cmd = new SqlCeCommand(sql, new SqlCeConnection(db)))
				return cmd.ExecuteScalar();
		}

		static SqlCeTable Load(SqlCeDatabase db, string strTable)
		{
			// The database schema is loaded first so Tables holds the current table names; only
			// then is the table's own schema loaded with columns, keys and indexes.
			db.LoadSchema();
			SqlCeTable table = (SqlCeTable)db.Tables[strTable];
			table.LoadSchema();
			return table;
		}

		static string NewFile()
		{
			// All file names share the 14-character "\My Documents\" prefix that Substring(14)
			// removes later.
			return @"\My Documents\" + Guid.NewGuid().ToString("N") + ".sdf";
		}

		[Fact]
		public void SqlCeSyntaxTheProjectSendsRuns()
		{
			SqlCeDatabase db = NewDatabase(NewFile());
			// Multi-row VALUES lists are accepted.
			Run(db, "CREATE TABLE TimeEntry (TEID int, TESendStatus nchar(1), Memo ntext)",
				"INSERT INTO TimeEntry VALUES (1, '0', 'a'), (2, '0', 'b')");
			// The SET and WHERE columns are qualified with the table name, and the parameter is
			// created untyped through CreateParameter.
			SqlCeCommand update = new SqlCeCommand("UPDATE TimeEntry SET TimeEntry.TESendStatus = 'F' WHERE TimeEntry.TEID = @TEID", new SqlCeConnection(db));
			SqlCeParameter param = (SqlCeParameter)update.CreateParameter();
			param.ParameterName = "@TEID";
			param.Value = 2;
			update.Parameters.Add(param);
			Assert.Equal(1, update.ExecuteNonQuery());
			update.Dispose();
			Assert.Equal("F", Scalar(db, "SELECT TESendStatus FROM TimeEntry WHERE TEID = 2"));

			// '+' concatenates strings, and a trailing semicolon is accepted.
			Assert.Equal("Ann | Ann", Scalar(db, "SELECT Name + ' | ' + Name AS Display FROM Customer ORDER BY Id;"));
			Assert.Equal("Annb", Scalar(db, "SELECT Customer.Name + Memo FROM Customer, TimeEntry WHERE TEID = 2"));
			// OrderId 10 plus Amount 5 gives 15.
			Assert.Equal(15, Convert.ToInt32(Scalar(db, "SELECT OrderId + Amount FROM Orders WHERE OrderId = 10")));
		}

		[Fact]
		public void SchemaLoadsKeysAndIndexesAndRenamesKeepThem()
		{
			SqlCeDatabase db = NewDatabase(NewFile());
			SqlCeTable orders = Load(db, "Orders");

			Assert.Equal(new[] { "Customer", "Orders" }, db.GetTableNames());
			Assert.Equal("PK_Orders", orders.PrimaryKey.Name);
			Assert.True(orders.Columns["OrderId"].PrimaryKey);
			Assert.True(orders.Columns["OrderId"].Identity);
			Assert.Equal(10, orders.Columns["OrderId"].Seed);
			Assert.Equal(2, orders.Columns["OrderId"].Increment);
			Assert.Equal("money", orders.Columns["Amount"].Type.SqlTypeName);
			// Row 0 of the schema table is the identity OrderId, so it is auto-increment; row 2,
			// Amount, is money and not long data.
			System.Data.DataTable schema = new SqlCeSchemaTable(orders).DataTable;
			Assert.Equal(true, schema.Rows[0]["IsAutoIncrement"]);
			Assert.Equal(false, schema.Rows[2]["IsLong"]);
			Assert.Equal(Collation.DESC, orders.Indexes["IX_Amount"].Columns[0].Collation);
			SqlCeForeignKey fk = orders.ForeignKeys["FK_Orders_Customer"];
			Assert.Equal("Customer", fk.RefTable.Name);
			Assert.Equal("Id", fk.PKColumns[0].Name);
			Assert.Equal("CustomerId", fk.FKColumns[0].Name);
			Assert.Equal("CASCADE", fk.OnDelete);
			// Seed 10 with step 2 over two rows gives a maximum of 12.
			Assert.Equal(12, Convert.ToInt32(Scalar(db, "SELECT MAX(OrderId) FROM Orders")));

			// The renames go to the device. Renaming onto an existing table or column name throws
			// SqlCeException.
			orders.Rename("Sales");
			orders.Columns["Amount"].Rename("Total");
			orders.Indexes["IX_Amount"].Name = "IX_Total";
			orders.PrimaryKey.Name = "PK_Sales";
			Assert.Throws<SqlCeException>(() => orders.Rename("Customer"));
			Assert.Throws<SqlCeException>(() => orders.Columns["Total"].Rename("CustomerId"));

			SqlCeTable sales = Load(db, "Sales");
			Assert.Equal("PK_Sales", sales.PrimaryKey.Name);
			Assert.Equal("Total", sales.Indexes["IX_Total"].Columns[0].Name);
			// The foreign key keeps its original name after its table is renamed.
			Assert.Equal("FK_Orders_Customer", sales.ForeignKeys[0].Name);
			Run(db, "INSERT INTO Sales (CustomerId, Total) VALUES (1, 1)");
			// The identity carries on past the rename: 12 + 2 = 14.
			Assert.Equal(14, Convert.ToInt32(Scalar(db, "SELECT MAX(OrderId) FROM Sales")));
			Run(db, "DELETE FROM Customer");
			// Deleting customers cascades to Sales, leaving it empty.
			Assert.Equal(0, Convert.ToInt32(Scalar(db, "SELECT COUNT(*) FROM Sales")));

			// After reseeding to 100 step 10, the empty table gets 100 and 110. An explicit 500
			// makes the next generated value 510, while the stored Seed still reads 100. A
			// non-identity column makes AlterIdentity return false.
			Assert.True(db.AlterIdentity("Sales", "OrderId", 100, 10));
			Assert.False(db.AlterIdentity("Sales", "Total", 1, 1));
			Run(db, "INSERT INTO Sales (Total) VALUES (1)", "INSERT INTO Sales (Total) VALUES (2)");
			Assert.Equal(110, Convert.ToInt32(Scalar(db, "SELECT MAX(OrderId) FROM Sales")));
			Run(db, "INSERT INTO Sales (OrderId, Total) VALUES (500, 3)", "INSERT INTO Sales (Total) VALUES (4)");
			Assert.Equal(510, Convert.ToInt32(Scalar(db, "SELECT OrderId FROM Sales WHERE Total = 4")));
			Assert.Equal(100, Load(db, "Sales").Columns["OrderId"].Seed);
		}

		[Fact]
		public void DisconnectAndReconnectDropAndRecreateKeysAndIndexes()
		{
			SqlCeDatabase db = NewDatabase(NewFile());
			SqlCeTable orders = Load(db, "Orders");
			SqlCeTable customer = (SqlCeTable)db.Tables["Customer"];
			SqlCeIndex pk = orders.PrimaryKey;

			// The orders object keeps the old key, index and foreign-key definitions that
			// ReconnectTable later recreates. While disconnected, customer 99 can be inserted with
			// no matching Customer row.
			db.DisconnectTable(orders);
			SqlCeTable bare = Load(db, "Orders");
			Assert.Null(bare.PrimaryKey);
			Assert.Empty(bare.Indexes);
			Assert.Empty(bare.ForeignKeys);
			Run(db, "INSERT INTO Orders (CustomerId, Amount) VALUES (99, 1)", "DELETE FROM Orders WHERE CustomerId = 99");

			// Once reconnected, the foreign key rejects customer 99 again, the primary key's
			// create command fails because the key exists, and dropping an unknown constraint
			// fails.
			db.ReconnectTable(orders);
			SqlCeTable back = Load(db, "Orders");
			Assert.Equal("PK_Orders", back.PrimaryKey.Name);
			Assert.Equal(Collation.DESC, back.Indexes["IX_Amount"].Columns[0].Collation);
			Assert.Equal("CASCADE", back.ForeignKeys["FK_Orders_Customer"].OnDelete);
			Assert.Throws<SqlCeException>(() => Run(db, "INSERT INTO Orders (CustomerId, Amount) VALUES (99, 1)"));
			Assert.Throws<SqlCeException>(() => Run(db, pk.CreateCommand));
			Assert.Throws<SqlCeException>(() => Run(db, "ALTER TABLE Orders DROP CONSTRAINT FK_None"));

			// The Orders definition is created under a new name, including the identity. Orders is
			// dropped before Customer, so the referencing table is gone before the table it refers
			// to.
			string strCreate = back.NamedCreateCommand("OrdersCopy");
			Run(db, strCreate, "INSERT INTO OrdersCopy (Amount) VALUES (3)", back.DropCommand, customer.DropCommand);
			Assert.Equal(new[] { "OrdersCopy" }, db.GetTableNames());
			Assert.Equal(10, Convert.ToInt32(Scalar(db, "SELECT OrderId FROM OrdersCopy")));
			// Reloading the copy gives back exactly the CREATE text that made it.
			Assert.Equal(strCreate, Load(db, "OrdersCopy").CreateCommand);
		}

		[Fact]
		public void TableCopyCopiesMappedColumnsOrReportsTheFailure()
		{
			SqlCeDatabase db = NewDatabase(NewFile());
			SqlCeTable orders = Load(db, "Orders");
			// Archive gets the same definition as Orders, including IDENTITY(10,2).
			Run(db, orders.NamedCreateCommand("Archive"));
			List<TableCopyStatus> seen = new List<TableCopyStatus>();

			SqlCeTableCopy copy = new SqlCeTableCopy();
			copy.SourceName = "Orders";
			copy.TargetName = "Archive";
			// OrderId is not mapped, so Archive generates its own 10 and 12. The mapped amounts
			// sum to 5 + 7.5 = 12.5.
			copy.MapColumn("Amount", "Amount");
			copy.MapColumn("CustomerId", "CustomerId");
			copy.Progress += (s, e) => seen.Add(e.Status);
			copy.Copy(db.GetPipe());
			Assert.Equal(new[] { TableCopyStatus.Progress, TableCopyStatus.Done }, seen.ToArray());
			Assert.Equal(12.5, Convert.ToDouble(Scalar(db, "SELECT SUM(Amount) FROM Archive")));
			Assert.Equal(12, Convert.ToInt32(Scalar(db, "SELECT MAX(OrderId) FROM Archive")));

			seen.Clear();
			copy.TargetName = "Missing";
			// A missing target throws a message naming it, after Progress and then Error have been
			// raised.
			SqlCeException x = Assert.Throws<SqlCeException>(() => copy.Copy(db.GetPipe()));
			Assert.Contains("Missing", x.Message);
			Assert.Equal(new[] { TableCopyStatus.Progress, TableCopyStatus.Error }, seen.ToArray());
		}

		[Fact]
		public void BackgroundCopyReportsTheFailureThroughProgress()
		{
			SqlCeDatabase db = NewDatabase(NewFile());
			SqlCeTableCopy copy = new SqlCeTableCopy();
			copy.SourceName = "Orders";
			copy.TargetName = "Missing";
			copy.MapColumn("Amount", "Amount");
			ManualResetEvent failed = new ManualResetEvent(false);
			copy.Progress += (s, e) => { if (e.Status == TableCopyStatus.Error) failed.Set(); };
			// BeginCopy runs the copy on a worker thread, and the failure shows only through the
			// Progress Error event, which is awaited for up to 5 seconds.
			copy.BeginCopy(db.GetPipe());
			Assert.True(failed.WaitOne(5000));
			// the worker takes the device's error after the event; before the mend it threw it there,
			// which ended this process
			Assert.True(SpinWait.SpinUntil(() => m_pipe.ErrorCount == 0, 5000));
			// The pipe's error count has gone back to 0, showing the worker took the device's
			// error after raising the event. The synchronous Copy below then fails with its own
			// error.
			Thread.Sleep(200);
			Assert.Throws<SqlCeException>(() => copy.Copy(db.GetPipe()));
		}

		[Fact]
		public void RepairWritesACheckedCopyOrReportsTheDevicesError()
		{
			string strSource = NewFile(), strRepaired = NewFile();
			SqlCeDatabase db = NewDatabase(strSource);
			db.Close();
			SqlCeEngine engine = new SqlCeEngine(db.GetPipe());

			// Repair writes a new file, which then opens with both orders and the primary key
			// still in place.
			engine.Repair(strSource, strRepaired, SqlCeRepairOption.RecoverCorruptedRows);
			SqlCeDatabase repaired = new SqlCeDatabase(m_pipe, strRepaired);
			m_dbs.Add(repaired);
			Assert.True(repaired.Open());
			Assert.Equal(2, Convert.ToInt32(Scalar(repaired, "SELECT COUNT(*) FROM Orders")));
			Assert.Equal("PK_Orders", Load(repaired, "Orders").PrimaryKey.Name);

			// Repairing onto a file that already exists raises the device's error.
			Assert.Throws<SqlCeException>(() => engine.Repair(strSource, strRepaired, SqlCeRepairOption.DeleteCorruptedRows));
			string strBroken = NewFile();
			// A text file written under the device folder is not a database, so repair fails even
			// with the version given.
			File.WriteAllText(Path.Combine(TestDevice.Dir, "My Documents", strBroken.Substring(14)), "not a database file at all");
			Assert.Throws<SqlCeException>(() => engine.Repair(strBroken, NewFile(), SqlCeRepairOption.DeleteCorruptedRows, SqlCeVersion.SqlCe35));
		}
	}
}
