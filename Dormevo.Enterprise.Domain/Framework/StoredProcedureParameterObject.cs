/*
 * Holds a stored procedure parameter's name, SQL type, size and value as settable properties; a
 * new instance starts with an empty name, Int type, size zero and a null value.
 */
using System.Data;

namespace Dormevo.Enterprise.Domain.Framework
{
	public class StoredProcedureParameterObject
	{
		private string m_Name = "";
		private System.Data.SqlDbType m_Type = global::System.Data.SqlDbType.Int;
		private int m_Size = 0;
		private object m_Value=null;

		public StoredProcedureParameterObject()
		{
		}		
		
		public string Name
		{
			get { return m_Name ; }
			set { m_Name  = value; }
		}		

		public System.Data.SqlDbType Type
		{
			get { return m_Type; }
			set { m_Type = value; }
		}		

		public int Size
		{
			get { return m_Size; }
			set { m_Size = value; }
		}		

		public object Value
		{
			get { return m_Value; }
			set { m_Value = value; }
		}		
	}
}
