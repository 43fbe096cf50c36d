/*
 * Keeps SqlCeParameter objects in an ArrayList in insertion order and looks them up by index or by
 * name. Name lookups go through IndexOf(string), a linear scan that returns the first match, so
 * with duplicate names the name indexer and RemoveAt(string) act on the earliest one. The Add
 * overloads that take a name, type and size build the parameter and return its index.
 */
using System;
using System.Data;
using System.Collections;
using System.Data.Common;

namespace Dallerex.DesktopSqlCe
{
	#region SqlCeParameterCollection class

	public class SqlCeParameterCollection : DbParameterCollection
	{
		private ArrayList m_arrPar = new ArrayList();

		public SqlCeParameterCollection()
		{
		}

		public override int Add(object value)
		{
			// Only SqlCeParameter objects are accepted; anything else, including null, throws
			// ArgumentException.
			if(value is SqlCeParameter)
				return m_arrPar.Add(value);

			throw new ArgumentException("Value is not an SqlCeParameter object");
		}
		
		public int Add(SqlCeParameter param)
		{
			// Returns the index of the new parameter, which is the count before adding.
			return m_arrPar.Add(param);
		}

		public int Add(string strParameterName, SqlDbType sqlDbType, int nSize)
		{
			SqlCeParameter param = new SqlCeParameter(strParameterName, sqlDbType, nSize);
			return Add(param);
		}

		public int Add(string strParameterName, SqlDbType sqlDbType, int nSize, string strColumn)
		{
			SqlCeParameter param = new SqlCeParameter(strParameterName, sqlDbType, nSize, strColumn);
			return Add(param);
		}

		public SqlCeParameter this[string strParameterName] 
		{
			get
			{
				// An unknown name throws here, whereas RemoveAt(string) ignores it.
				int nIndex = IndexOf(strParameterName);
				if(nIndex == -1)
				{
					throw new ArgumentOutOfRangeException("strParameterName", strParameterName, "Parameter name not found.");
				}
				return m_arrPar[nIndex] as SqlCeParameter ;
			}
			set
			{
				int nIndex = IndexOf(strParameterName);
				if(nIndex == -1)
				{
					throw new ArgumentOutOfRangeException("strParameterName", strParameterName, "Parameter name not found.");
				}
				// Replaces the parameter at the position of the first matching name, so that
				// position stays the same.
				m_arrPar[nIndex] = value;
			}
		}

		public SqlCeParameter this[int iIndex] 
		{
			get
			{
				return m_arrPar[iIndex] as SqlCeParameter ;
			}
			set
			{
				m_arrPar[iIndex] = value;
			}
		}

		public override void RemoveAt(string strParameterName)
		{
			int nIndex = IndexOf(strParameterName);
			// Removes nothing and raises no error when the name is absent.
			if(nIndex != -1)
                m_arrPar.RemoveAt(nIndex);
		}

		public override void RemoveAt(int index)
		{
			m_arrPar.RemoveAt(index);
		}

		public override bool Contains(string strParameterName)
		{
			return (IndexOf(strParameterName) != -1);
		}

		public override int IndexOf(string strParameterName)
		{
			for(int i = 0; i < m_arrPar.Count; i++)
			{
				SqlCeParameter param = m_arrPar[i] as SqlCeParameter;
				// Uses string equality, so the match is exact and case-sensitive: "@Id" does not
				// find "@id".
				if(param.ParameterName == strParameterName)
					return i;
			}

			return -1;
		}

		public override bool IsReadOnly 
		{
			get
			{
				return false;
			}
		}

		public override void Insert(int index, object value) 
		{
			m_arrPar.Insert(index, value);
		}

		public override void Remove(object value)
		{
			// Removes the first element equal to the value and does nothing when none is found.
			m_arrPar.Remove(value);
		}

		public override void Clear()
		{
			m_arrPar.Clear();
		}

		public override bool IsFixedSize 
		{
			get
			{
				return false;
			}
		}

		public override bool IsSynchronized 
		{
			get
			{
				return m_arrPar.IsSynchronized;
			}
		}

		public override int Count 
		{
			get
			{
				return m_arrPar.Count;
			}
		}

		public override void CopyTo(Array array, int index)
		{
			m_arrPar.CopyTo(array, index);
		}

		public override object SyncRoot 
		{
			get
			{
				return m_arrPar.SyncRoot;
			}
		}

		public override IEnumerator GetEnumerator()
		{
			return m_arrPar.GetEnumerator();
		}

		public override void AddRange(Array values)
		{
			throw new Exception("The method AddRange is not implemented.");
		}

		public override bool Contains(object value)
		{
			// Matches by name, not by object, so a different parameter with the same name counts
			// as contained, while IndexOf(object) compares the object itself.
			SqlCeParameter param = value as SqlCeParameter;
			return (param != null) && Contains(param.ParameterName);
		}

		protected override DbParameter GetParameter(string parameterName) 
		{
			throw new Exception("The method GetParameter is not implemented.");
		}

		protected override DbParameter GetParameter(int index) 
		{
			return m_arrPar[index] as SqlCeParameter;
		}

		public override int IndexOf(object value)
		{
			return m_arrPar.IndexOf(value);
		}
      
		protected override void SetParameter(string parameterName, DbParameter value) 
		{
			throw new Exception("The method SetParameter is not implemented.");
		}
      
		protected override void SetParameter(int index, DbParameter value) 
		{
			throw new Exception("The method SetParameter is not implemented.");
		}
	}

	#endregion
}
