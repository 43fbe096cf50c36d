/*
 * Exception that carries a DbErrorCollection, created empty with each instance; Errors has no
 * setter, so callers fill it through Errors.Add.
 */
using System;


namespace Dallerex.Data
{
	public class DbException : Exception
	{
		protected DbErrorCollection m_errors = new DbErrorCollection();

		public DbException()
		{}
 
		public DbException(string strMessage) : base(strMessage)
		{}
 
		public DbErrorCollection Errors
		{
			get
			{
				return m_errors;
			}
		}
	}
}
