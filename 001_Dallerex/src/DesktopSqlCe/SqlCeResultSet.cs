/*
 * Exposes a SqlCeDataReader over a rowset as an enumerable list source for data binding. Reading
 * comes from the base class, while ContainsListCollection, GetList and enumeration each throw
 * Exception.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Wraps a SqlCeDataReader for binding to DataGrids, et al.
	/// </summary>
	public class SqlCeResultSet : SqlCeDataReader, IEnumerable, IListSource
	{
		/// <summary>
		/// Internal, so only this assembly can build one from a rowset.
		/// </summary>
		internal SqlCeResultSet (SqlCeRowset rowset) : base (rowset) 
		{
		}
 
		#region IListSource
		public bool ContainsListCollection
		{
			get
			{
				throw new Exception("The method or operation is not implemented.");
			}
		}
 
		public IList GetList()
		{
			throw new Exception("The method or operation is not implemented.");
		}
		#endregion
		#region IEnumerable
 
		IEnumerator IEnumerable.GetEnumerator()
		{
			throw new Exception("The method or operation is not implemented.");
		}
		#endregion
	}
}
