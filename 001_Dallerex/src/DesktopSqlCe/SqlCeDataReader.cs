/*
 * Exposes a SqlCeRowset through the ADO.NET DbDataReader interface in one of three modes. In Row
 * mode it moves a live cursor (MoveFirst, then MoveNext), and only this mode allows Seek. Bulk
 * mode calls GetAllRows once and then steps with GetNextRow. Buffered mode copies the whole rowset
 * into a DataTable on the first Read and serves values from the current DataRow. Every accessor
 * branches on the mode. Reader ordinals are zero-based, while rowset value calls take i + 1 and
 * column lookups skip a leading bookmark column.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Text;
using Dallerex.Data;


namespace Dallerex.DesktopSqlCe
{
	public enum SqlCeDataReaderMode
	{
		Row,
		Bulk,
		Buffered,
	}

	public class SqlCeDataReader : DbDataReader
	{
		protected SqlCeRowset m_rowset;
		private bool m_bDisposed = false;
		private bool m_bRead = false;
		private int m_nRecords;
		private DataTable m_dataTable;
		private DataRow m_row;
		private int m_iRow = -1;
		/// <summary>
		/// Bulk is the default. Mode should be chosen before the first Read, because the
		/// mode-specific setup runs only on that call.
		/// </summary>
		private SqlCeDataReaderMode m_mode = SqlCeDataReaderMode.Bulk;

		internal SqlCeDataReader(SqlCeRowset rowset)
		{
			m_rowset = rowset;
		}

		~SqlCeDataReader()
		{
			Dispose(false);
		}


		public SqlCeDataReaderMode Mode
		{
			get { return m_mode; }
			set { m_mode = value; }
		}

		/// <summary>
		/// Throws in Bulk and Buffered modes. A failed seek is reported as "Record not found."
		/// instead of returning false.
		/// </summary>
		public void Seek(DbSeekOptions dbSeekOptions, object[] index)
		{
			if (m_mode != SqlCeDataReaderMode.Row)
			{
				throw new InvalidOperationException("Seek can only be used in Row mode.");
			}

			if (!m_rowset.Seek(dbSeekOptions, index))
			{
				throw new SqlCeException("Record not found.");
			}
		}

		public SqlCeRowset Rowset
		{
			get { return m_rowset; }
		}

		public DataTable DataTable
		{
			get { return m_dataTable; }
		}

		public override int RecordsAffected
		{
			get { return m_nRecords; }
		}

		public override bool IsClosed
		{
			get { return !m_rowset.IsOpen; }
		}

		public override bool NextResult()
		{
			return false;
		}

		/// <summary>
		/// Buffered mode disposes only the table and clears the current row, leaving the rowset
		/// open. The other modes close the rowset if it is still open.
		/// </summary>
		public override void Close()
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				if (m_dataTable != null)
				{
					m_dataTable.Dispose();
				}

				m_iRow = -1;
				m_row = null;
			}
			else
			{
				if (m_rowset.IsOpen)
				{
					m_rowset.Close();
				}
			}
		}

		/// <summary>
		/// The first call does the mode's setup and positions on the first row. Later calls advance
		/// one row. The result is false once no row is current.
		/// </summary>
		public override bool Read()
		{
			bool bResult = true;

			if (!m_bRead)
			{
				switch (m_mode)
				{
					case SqlCeDataReaderMode.Row:
					{
						bResult = m_rowset.MoveFirst();
						break;
					}

					case SqlCeDataReaderMode.Buffered:
					{
						// The table's columns are built from the rowset and then filled. An empty
						// result makes this first Read return false with no current row.
						m_dataTable = m_rowset.BuildDataTable("DataReader");
						bResult = m_rowset.LoadDataTable(m_dataTable);
		
						if (bResult)
						{
							if (m_dataTable.Rows.Count > 0)
							{
								m_iRow = 0;
								m_row = m_dataTable.Rows[0];
							}
							else
							{
								bResult = false;
								m_iRow = -1;
								m_row = null;
							}
						}
						break;
					}

					case SqlCeDataReaderMode.Bulk:
					{
						m_rowset.GetAllRows();
						bResult = m_rowset.GetNextRow();
						break;
					}
				}

				m_bRead = true;
			}
			else
			{
				switch (m_mode)
				{
					case SqlCeDataReaderMode.Row:
					{
						bResult = m_rowset.MoveNext();
						break;
					}

					case SqlCeDataReaderMode.Buffered:
					{
						// Past the end (m_iRow -1) Read stays false.
						bResult = false;
						if (m_iRow != -1)
						{
							if (m_iRow < m_dataTable.Rows.Count)
							{
								// With two rows, the first Read sets index 0. The second Read
								// moves to 1 and returns true. The third moves to 2, which is not
								// below 2, so it resets to -1 and returns false.
								m_iRow++;
								if (m_iRow < m_dataTable.Rows.Count)
								{
									m_row = m_dataTable.Rows[m_iRow];
									bResult = true;
								}
								else
								{
									m_row = null;
									m_iRow = -1;
									bResult = false;
								}
							}
						}
						break;
					}

					case SqlCeDataReaderMode.Bulk:
					{
						bResult = m_rowset.GetNextRow();
						break;
					}
				}
			}

			return bResult;
		}

		public override int Depth
		{
			get { return 0; }
		}

		public override DataTable GetSchemaTable()
		{
			SqlCeSchemaTable table = new SqlCeSchemaTable(m_rowset);

			return table.DataTable;
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		
		/// <summary>
		/// Idempotent through m_bDisposed. Only an explicit Dispose releases the table and the
		/// rowset; the finalizer path just marks the reader disposed.
		/// </summary>
		protected override void Dispose(bool bDisposing)
		{
			if (m_bDisposed)
				return;

			if (bDisposing)
			{
				if (m_dataTable != null)
				{
					m_dataTable.Dispose();
				}

				m_rowset.Dispose();
			}

			m_bDisposed = true;

		}

		/// <summary>
		/// Buffered rows are indexed from 0 like the reader. Rowset values are read at i + 1, so
		/// reader column 0 is rowset column 1.
		/// </summary>
		public override object GetValue(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return m_row[i];
			}
			return m_rowset.GetObject(i + 1);
		}

		public override Int64 GetInt64(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (Int64)m_row[i];
			}
			return m_rowset.GetInt64(i + 1);
		}

		public override double GetDouble(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (double)m_row[i];
			}
			return m_rowset.GetDouble(i + 1);
		}

		public override bool GetBoolean(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (bool)m_row[i];
			}
			return m_rowset.GetBoolean(i + 1);
		}

		public override Guid GetGuid(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (Guid)m_row[i];
			}
			return m_rowset.GetGuid(i + 1);
		}

		public override DateTime GetDateTime(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (DateTime)m_row[i];
			}
			return m_rowset.GetDateTime(i + 1);
		}

		public override int GetInt32(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (int)m_row[i];
			}
			return m_rowset.GetInt32(i + 1);
		}

		public override byte GetByte(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (byte)m_row[i];
			}
			return m_rowset.GetByte(i + 1);
		}

		public override decimal GetDecimal(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (decimal)m_row[i];
			}
			return m_rowset.GetDecimal(i + 1);
		}

		public override float GetFloat(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (float)m_row[i];
			}
			return (float)m_rowset.GetSingle(i + 1);
		}

		public override string GetString(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (string)m_row[i];
			}
			return m_rowset.GetString(i + 1);
		}

		public override char GetChar(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (char)m_row[i];
			}
			return m_rowset.GetChar(i + 1);
		}

		public override Int16 GetInt16(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return (Int16)m_row[i];
			}
			return m_rowset.GetInt16(i + 1);
		}

		public override object this[string name]
		{
			get
			{
				if (m_mode == SqlCeDataReaderMode.Buffered)
				{
					return m_row[name];
				}
				return m_rowset.GetObject(name);
			}
		}

		public override object this[int i]
		{
			get
			{
				if (m_mode == SqlCeDataReaderMode.Buffered)
				{
					return m_row[i];
				}
				return m_rowset.GetObject(i + 1);
			}
		}

		public override bool IsDBNull(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return ((m_row[i] == null) || (m_row[i] == System.DBNull.Value));
			}
			return (m_rowset.IsNull(i + 1) == true);
		}

		public override Int64 GetBytes(Int32 i, Int64 fieldOffset, byte[] buffer, Int32 bufferoffset, Int32 length)
		{
			return 0;
		}

		/// <summary>
		/// In Buffered mode the type is the runtime type of the current row's value. Otherwise it
		/// comes from the rowset column metadata, skipping the bookmark column when present.
		/// </summary>
		public override Type GetFieldType(int i)
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				return m_row[i].GetType();
			}
			else
			{
				if (m_rowset.HasBookmark)
				{
					i += 1;
				}
				return m_rowset.Columns[i].Type.Type;
			}
		}

		/// <summary>
		/// Returns how many values were copied, capped by the array length. For 5 columns and a
		/// 3-element array it fills 0 to 2 and returns 3; a bookmark column is not counted.
		/// </summary>
		public override Int32 GetValues(object[] values)
		{
			int nColumns = 0;
			int i;

			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				nColumns = m_dataTable.Columns.Count;

				for (i = 0; i < nColumns; i++)
				{
					if (i < values.Length)
					{
						values[i] = m_row[i];
					}
					else
					{
						return i;
					}
				}
			}
			else
			{
				int nBookmark = 0;

				nColumns = m_rowset.Columns.Count;
				if (m_rowset.HasBookmark)
				{
					nBookmark = 1;
				}

				for (i = 0; i < nColumns - nBookmark; i++)
				{
					if (i < values.Length)
					{
						values[i] = m_rowset.GetObject(i + 1);
					}
					else
					{
						return i;
					}
				}
			}

			return i;
		}

		public override string GetName(int i)
		{
			if (m_rowset.HasBookmark)
			{
				i += 1;
			}

			return m_rowset.Columns[i].Name;
		}

		public override Int32 FieldCount
		{
			get
			{
				if (m_rowset.HasBookmark)
				{
					return (m_rowset.Columns.Count - 1);
				}
				return m_rowset.Columns.Count;
			}
		}

		/// <summary>
		/// The rowset index is one-based, so a rowset index of 3 becomes reader ordinal 2. An
		/// unknown name throws IndexOutOfRangeException.
		/// </summary>
		public override Int32 GetOrdinal(string name)
		{
			int i = m_rowset.GetColumnIndex(name);

			if (i == -1)
			{
				throw new IndexOutOfRangeException("Invalid field name: " + name);
			}

			return (i - 1);
		}

		public override string GetDataTypeName(int i)
		{
			if (m_rowset.HasBookmark)
			{
				i += 1;
			}

			return m_rowset.Columns[i].Type.SqlTypeName;
		}

		public override Int64 GetChars(int i, Int64 fieldoffset, char[] buffer, int bufferoffset, int length)
		{
			return 0;
		}

		public override System.Collections.IEnumerator GetEnumerator()
		{
			if (m_mode == SqlCeDataReaderMode.Buffered)
			{
				if (m_dataTable != null)
				{
					return(m_dataTable.Rows.GetEnumerator());
				}
				throw new InvalidOperationException("Internal data table is not initialized.");
			}
			throw new InvalidProgramException("The method or operation is not implemented.");
		}

		/// <summary>
		/// In Buffered mode this stays false until the first Read has built the table. The other
		/// modes ask the rowset's row count.
		/// </summary>
		public override bool HasRows
		{
			get
			{
				if (m_mode == SqlCeDataReaderMode.Buffered)
				{
					return (m_dataTable != null && m_dataTable.Rows.Count != 0);
				}
				else
				{
					return (m_rowset.RowCount != 0);
				}
			}
		}
	}
}
