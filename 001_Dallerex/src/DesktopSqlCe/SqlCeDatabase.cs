/*
 * Represents one database on a device reached through a Pipe, held as a native handle from
 * SqlCeDbNew. Settings live in m_dbProps and take effect only when Open or Create passes them to
 * the device. A successful open stores the device's server index, and Close resets it to -1.
 * Several databases can share a pipe, so Select routes the pipe to this server before device
 * calls. Table names come from a SchemaGetTables reply. DisconnectTable and ReconnectTable drop
 * and recreate a table's keys, indexes and constraints through SqlCeCmd.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Text;
using Dallerex.Data;


namespace Dallerex.DesktopSqlCe
{
	public delegate void SqlCeDatabaseClosedEventHandler(object sender, EventArgs e);

	public enum SqlCeEncryptionMode
	{
		None = 0,
		Encrypted = 1
	}

	public enum SqlCeTransactionCommitMode
	{
		Deferred = 0,
		Immediate = 1
	}

	/// <summary>
	/// OLE DB DB_MODE_* values.
	/// </summary>
	public enum SqlCeDatabaseInitMode
	{
		Read = 1,
		Write = 2,
		ReadWrite = 3
	}

	/// <summary>
	/// The major version is in bits 8-15.
	/// </summary>
	public enum SqlCeVersion
	{
		Default = 0,
		SqlCe20 = 0x0200,
		SqlCe30 = 0x0300,
		SqlCe35 = 0x0305
	}

	public class SqlCeDatabase : DbDatabase, IDisposable
	{
		protected Pipe m_pipe;
		protected IntPtr m_pDb = IntPtr.Zero;
		/// <summary>
		/// -1 while closed. While open it is the server index that Select passes to the pipe.
		/// </summary>
		protected int m_iIndex = -1;
		
		/// <summary>
		/// Settings passed by reference on Open and Create. Property setters change only this copy,
		/// so changes apply at the next open.
		/// </summary>
		protected RSQL_DATABASE m_dbProps = new RSQL_DATABASE();

		protected bool m_bIsDisposed;
		protected SqlCeTableCollection m_arrTables;

		protected SqlCeDatabaseClosedEventHandler m_closedEvent;
		protected SqlCeTableCreatedEventHandler m_newTableEvent;


		public SqlCeDatabase(Pipe pipe)
		{
			PropDefaults();
			m_pipe = pipe;
			m_pDb = SqlCeApi.SqlCeDbNew();
			m_arrTables = new SqlCeTableCollection(m_dbTables);
		}

		public SqlCeDatabase(Pipe pipe, string strFileName)
		{
			PropDefaults();
			m_pipe = pipe;
			m_dbProps.strFileName = strFileName;
			m_pDb = SqlCeApi.SqlCeDbNew();
			m_arrTables = new SqlCeTableCollection(m_dbTables);
		}

		/// <summary>
		/// Shared by both constructors; a file name given to the constructor is set after these
		/// defaults.
		/// </summary>
		private void PropDefaults()
		{
			m_dbProps.nEncryptMode		= (int)SqlCeEncryptionMode.None;
			m_dbProps.nAutoShrink		= 60;
			m_dbProps.nBufferMax		= 640;
			m_dbProps.nCommitMode		= (int)SqlCeTransactionCommitMode.Deferred;
			m_dbProps.nDatabaseMax		= 128;
			m_dbProps.nFlushInterval	= 10;
			m_dbProps.nLocale			= 0;
			m_dbProps.nLockEscalation	= 100;
			m_dbProps.nLockTimeout		= 2000;
			m_dbProps.nTempFileMax		= 128;
			m_dbProps.nVersion			= (int)SqlCeVersion.Default;
			m_dbProps.nInitMode			= (int)SqlCeDatabaseInitMode.ReadWrite;
			m_dbProps.strFileName		= "";
			m_dbProps.strPassword		= "";
			m_dbProps.strTempPath		= "";
		}

		~SqlCeDatabase()
		{
			Dispose(false);
		}

		/// <summary>
		/// Runs once. It closes the database, which may raise Closed, and then frees the native
		/// handle.
		/// </summary>
		protected virtual void Dispose(bool bDisposing)
		{
			if (m_bIsDisposed)
				return;

			Close();
			SqlCeApi.SqlCeDbDelete(m_pDb);
			m_pDb = IntPtr.Zero;
			m_bIsDisposed = true;
		}
		
		/// <summary>
		/// Closes any open session first, so reopening raises Closed. On success the server index
		/// is read from the handle; a zero native result returns false.
		/// </summary>
		public bool Open()
		{
			Close();
			if (SqlCeApi.SqlCeDbOpenEx(m_pipe.PipePtr, m_pDb, ref m_dbProps) != 0)
			{
				m_iIndex = SqlCeApi.SqlCeDbGetIndex(m_pDb);
				return true;
			}

			return false;
		}

		public bool Create(bool bOverwrite)
		{
			Close();
			if (SqlCeApi.SqlCeDbCreateEx(m_pipe.PipePtr, m_pDb, ref m_dbProps) != 0)
			{
				m_iIndex = SqlCeApi.SqlCeDbGetIndex(m_pDb);
				return true;
			}

			return false;
		}

		public event SqlCeDatabaseClosedEventHandler Closed
		{
			add
			{
				m_closedEvent += value;
			}

			remove
			{
				m_closedEvent -= value;
			}
		}

		public event SqlCeTableCreatedEventHandler TableCreated
		{
			add
			{
				m_newTableEvent += value;
			}

			remove
			{
				m_newTableEvent -= value;
			}
		}

		/// <summary>
		/// The table is added to Tables and the event raised only when a TableCreated handler is
		/// attached; with no handler nothing happens.
		/// </summary>
		public void OnNewTable(string strTableName)
		{
			if (m_newTableEvent != null)
			{
				SqlCeTable table = new SqlCeTable(this, strTableName);

				Tables.Add(table);
				m_newTableEvent(this, new SqlCeTableCreatedEventArgs(strTableName));
			}
		}

		protected void OnClose()
		{
			if (m_closedEvent != null)
			{
				EventArgs args = new EventArgs();

				m_closedEvent(this, args);
			}
		}

		/// <summary>
		/// Returns true only if the database was open and the native close succeeded. Closed is
		/// raised before the index is reset to -1.
		/// </summary>
		public bool Close()
		{
			if (IsOpen)
			{
				Select();
				
				if (SqlCeApi.SqlCeDbClose(m_pipe.PipePtr, m_pDb) != 0)
				{
					OnClose();
					m_iIndex = -1;
					return true;
				}
			}

			return false;
		}
		
		public bool IsOpen
		{
			get
			{
				return (SqlCeApi.SqlCeDbIsOpen(m_pDb) != 0);
			}
		}

		public string FileName
		{
			get { return m_dbProps.strFileName; }
			set	{ m_dbProps.strFileName = value; }
		}

		public string Password
		{
			set	{ m_dbProps.strPassword = value; }
		}

		public bool Encrypted
		{
			get
			{
				return (m_dbProps.nEncryptMode != 0);
			}
			set
			{
				m_dbProps.nEncryptMode = (value) ? 1 : 0;
			}
		}

		public SqlCeEncryptionMode EncryptionMode
		{
			get { return (SqlCeEncryptionMode)m_dbProps.nEncryptMode; }
			set { m_dbProps.nEncryptMode = (int)value; }
		}

		public string TempPath
		{
			get { return m_dbProps.strTempPath; }
			set	{ m_dbProps.strTempPath = value; }
		}

		public SqlCeTransactionCommitMode CommitMode
		{
			get	{ return (SqlCeTransactionCommitMode)m_dbProps.nCommitMode; }
			set	{ m_dbProps.nCommitMode = (int)value; }
		}
		
		public int Locale
		{
			get	{ return m_dbProps.nLocale; }
			set	{ m_dbProps.nLocale = value; }
		}

		public int FlushInterval
		{
			get { return m_dbProps.nFlushInterval; }
			set { m_dbProps.nFlushInterval = value; }
		}

		public int LockTimeout
		{
			get { return m_dbProps.nLockTimeout; }
			set { m_dbProps.nLockTimeout = value; }
		}

		public int LockEscalation
		{
			get { return m_dbProps.nLockEscalation; }
			set { m_dbProps.nLockEscalation = value; }
		}

		public int AutoShrinkThreshold
		{
			get	{ return m_dbProps.nAutoShrink; }
			set	{ m_dbProps.nAutoShrink = value; }
		}

		public SqlCeDatabaseInitMode InitMode
		{
			get { return (SqlCeDatabaseInitMode)m_dbProps.nInitMode; }
			set { m_dbProps.nInitMode = (int)value; }
		}

		public int MaximumSize
		{
			get { return m_dbProps.nDatabaseMax; }
			set	{ m_dbProps.nDatabaseMax = value; }
		}

		public int MaximumBuffer
		{
			get { return m_dbProps.nBufferMax; }
			set { m_dbProps.nBufferMax = value; }
		}

		public SqlCeTableCollection Tables
		{
			get	{ return m_arrTables;	}
		}

		/// <summary>
		/// GetPipe ignores whether Select succeeded. GetPipePtr throws when selection fails.
		/// </summary>
		public Pipe GetPipe()
		{
            this.Select();
            return m_pipe;
		}

		internal IntPtr GetPipePtr()
		{
			if (!Select())
			{
				throw new InvalidOperationException("Failed to select the database.");
			}

			return m_pipe.PipePtr;	
		}
		
		/// <summary>
		/// The version's high byte, for example 0x0305 &gt;&gt; 8 = 3.
		/// </summary>
		public int MajorVersion
		{
			get
			{
				return (SqlCeApi.SqlCeDbGetVersion(m_pDb) >> 8);
			}
		}

		public SqlCeVersion Version
		{
			get
			{
				return (SqlCeVersion)SqlCeApi.SqlCeDbGetVersion(m_pDb);
			}
			set
			{
				m_dbProps.nVersion = (int)value;
			}
		}

		public int ServerIndex
		{
			get { return m_iIndex; }
		}

		/// <summary>
		/// With no server index (closed) there is nothing to route, so it reports success without
		/// touching the pipe.
		/// </summary>
		public bool Select()
		{
			if (m_iIndex == -1)
			{
				return true;
			}

			return m_pipe.SelectServer(m_iIndex);
		}

		public SqlCeTransaction BeginTransaction()
		{
			return new SqlCeTransaction(this);
		}

		/// <summary>
		/// The reply starts with an Int32 count, and names start at byte 8 in 264-byte slots, each
		/// read as 256 bytes of UTF-16 with trailing NULs trimmed. The third name (i = 2) starts at
		/// 8 + 2 * 264 = 536. With zero tables this returns null rather than an empty array.
		/// </summary>
		public string[] GetTableNames()
		{
			List<string> aryTables = new List<string>();

			string[] arrResult = null;

			this.Select();
			m_pipe.Write(CommandCode.SchemaGetTables);

			if (m_pipe.WaitFor(CommandCode.SchemaTableList))
			{
				PipeMessage msg = m_pipe.GetMessage();
				int i;
				int nTables;
				char[] trimChars = new char[1];

				nTables = BitConverter.ToInt32(msg.Data, 0);
				for (i = 0; i < nTables; i++)
				{
					string strTableName;

					strTableName = System.Text.Encoding.Unicode.GetString(msg.Data, 8 + i * 264, 256);
					
					aryTables.Add(strTableName.TrimEnd(trimChars));
				}
			}
			else
			{
				throw new ApplicationException("Failed to receive the database schema.");
			}

            if (aryTables.Count > 0)
            {
                arrResult = new string[aryTables.Count];

                aryTables.CopyTo(arrResult);
            }
            
			return arrResult;
		}

		/// <summary>
		/// Clears the collection first, so a reload replaces the tables instead of adding
		/// duplicates. It reads the same reply layout as GetTableNames.
		/// </summary>
		public override void LoadSchema()
		{
            this.m_arrTables.Clear();

            this.Select();

			// Send database schema request to device
			m_pipe.Write(CommandCode.SchemaGetTables);

			// Wait for response
			if (m_pipe.WaitFor(CommandCode.SchemaTableList))
			{
				PipeMessage msg = m_pipe.GetMessage();
				int i;
				int nTables;
				char[] trimChars = new char[1];
				
				// The first Int32 is the number of tables in the database

				nTables = BitConverter.ToInt32(msg.Data, 0);

				for (i = 0; i < nTables; i++)
				{
					string strTableName;
					
					strTableName = System.Text.Encoding.Unicode.GetString(msg.Data, 8 + i * 264, 256);
					SqlCeTable table = new SqlCeTable(this, strTableName.TrimEnd(trimChars));
					m_arrTables.Add(table);
				}
			}
			else
			{
				throw new ApplicationException("Failed to receive the database schema.");
			}
		}

		/// <summary>
		/// Drops in dependency order. First go foreign keys in other tables that point at this
		/// table, then the table's own foreign keys, indexes, unique constraints and finally the
		/// primary key, which cannot be dropped while referenced.
		/// </summary>
		public void DisconnectTable(SqlCeTable table)
		{
			// Drop all foreign key constraints
			SqlCeCmd cmd = new SqlCeCmd(this);

			foreach (SqlCeTable tbl in Tables)
			{
				if (tbl != table)
				{
					// A table without loaded columns has its schema loaded first, so that its
					// foreign keys can be checked.
					if (tbl.Columns.Count == 0)
					{
						tbl.LoadSchema();
					}

					foreach (SqlCeForeignKey foreignKey in tbl.ForeignKeys)
					{
						if (foreignKey.RefTable == table)
						{
							cmd.CommandText = foreignKey.DropCommand;
							cmd.Execute();
						}
					}
				}
			}

			foreach (SqlCeForeignKey constraint in table.ForeignKeys)
			{
				cmd.CommandText = constraint.DropCommand;
				cmd.Execute();
			}

			// Drop all indexes
			foreach (SqlCeIndex index in table.Indexes)
			{
				cmd.CommandText = index.DropCommand;
				cmd.Execute();
			}

			// Drop all unique constraints
			foreach (SqlCeIndex unique in table.UniqueConstraints)
			{
				cmd.CommandText = unique.DropCommand;
				cmd.Execute();
			}

			// Drop primary key
			if (table.PrimaryKey != null)
			{
				cmd.CommandText = table.PrimaryKey.DropCommand;
				cmd.Execute();
			}

			cmd.Dispose();
		}

		/// <summary>
		/// Reverses DisconnectTable. The primary key, indexes and unique constraints are created
		/// before the foreign keys that other tables point at this table, which need the referenced
		/// key to exist.
		/// </summary>
		public void ReconnectTable(SqlCeTable table)
		{
			SqlCeCmd cmd = new SqlCeCmd(this);

			if (table.PrimaryKey != null)
			{
				cmd.CommandText = table.PrimaryKey.CreateCommand;
				cmd.Execute();
			}

			// Create indexes
			foreach (SqlCeIndex index in table.Indexes)
			{
				cmd.CommandText = index.CreateCommand;
				cmd.Execute();
			}

			// Create unique constraints
			foreach (SqlCeIndex unique in table.UniqueConstraints)
			{
				cmd.CommandText = unique.CreateCommand;
				cmd.Execute();
			}

			foreach (SqlCeTable tbl in Tables)
			{
				if (tbl != table)
				{
					foreach (SqlCeForeignKey constraint in tbl.ForeignKeys)
					{
						if (constraint.RefTable == table)
						{
							cmd.CommandText = constraint.CreateCommand;
							cmd.Execute();
						}
					}
				}
			}

			// Create foreign keys
			foreach (SqlCeForeignKey constraint in table.ForeignKeys)
			{
				cmd.CommandText = constraint.CreateCommand;
				cmd.Execute();
			}

			cmd.Dispose();
		}

		public bool TrackChanges(int nGeneration)
		{
			// As Close, these select this database's server first so a shared pipe reaches it.
			Select();
			return (SqlCeApi.SqlCeDbTrack(m_pipe.PipePtr, m_pDb, nGeneration) != 0);
		}

		public bool TrackMarkedChanges(int nGeneration)
		{
			Select();
			return (SqlCeApi.SqlCeDbTrackMarked(m_pipe.PipePtr, m_pDb, nGeneration) != 0);
		}

		/// <summary>
		/// Sends the table, column, seed and increment in an ALTERIDENTITY block after selecting
		/// this database's server.
		/// </summary>
		public bool AlterIdentity(string strTable, string strColumn, int nSeed, int nIncrement)
		{
			ALTERIDENTITY alterIdentity = new ALTERIDENTITY();

			alterIdentity.iIndex = -1;
			alterIdentity.nType = 0;
			alterIdentity.strTableName = strTable;
			alterIdentity.strColumnName = strColumn;
			alterIdentity.nSeed = nSeed;
			alterIdentity.nIncr = nIncrement;

			Select();
			return SqlCeApi.TableSetIdentity(m_pipe.PipePtr, ref alterIdentity);

		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
