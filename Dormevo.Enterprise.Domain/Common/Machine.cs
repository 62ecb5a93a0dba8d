namespace Dormevo.Enterprise.Domain.Common
{
	/// <summary>
	/// This class contains attributes about the configured 
	/// license machines
	/// </summary>
	public class Machine
	{
		/// <summary>
		/// Defaults to empty so the case-insensitive lookups can call ToLower on a machine whose
		/// name was never set.
		/// </summary>
		private string m_Name		= "";
		internal Machine()
		{			
		}
		#region Public member properties
		public string Name
		{
			get{ return m_Name; }
			set{ m_Name = value; }
		}
		#endregion
	}
}
