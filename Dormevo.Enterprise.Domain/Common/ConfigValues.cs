using System;
using System.IO;
using System.Xml;

using Dormevo.Utility.Encryption;
using Microsoft.Win32;

namespace Dormevo.Enterprise.Domain.Common
{
	/// <summary>
	/// This class contains the values retrieved from config.bin file.  Values are loaded the first time any of them is accessed.
	/// </summary>
	public class ConfigValues
	{
		#region private vars
		private const string REGISTRY_LOCATION = @"SOFTWARE\Dormevo\WebServices\Install";
		private const string REGISTRY_VALUE    = @"DestinationPath";

		private const string FILE_NAME = "config.bin";
		private const string ENCRYPTION_KEY	= "ENCRYPTION_KEY_PLACEHOLDER";

		private static ConfigValues m_Instance;
        private string m_ConnectionString   = string.Empty;
        private string m_ConfigFile = string.Empty;
		private MachineCollection	m_LicensedMachines		= new MachineCollection();
		#endregion

		private ConfigValues()
		{
		}
		#region singleton implementation
		/// <summary>
		/// Creates the instance and loads the file on first use only. Later edits to the file are
		/// not picked up by this instance.
		/// </summary>
		private static ConfigValues GetInstance()
		{
			if( m_Instance == null )  	
			{	
				m_Instance = new ConfigValues();
				m_Instance.InitializeValues();
			}		
			return m_Instance;		
		}
		#endregion

		#region public props
        public static string ConnectionString
        {
            get
            {
                return GetInstance().m_ConnectionString;
            }
            set
            {
                // The instance is fetched first, so the file is still loaded once. The assigned
                // value then replaces the loaded one.
                GetInstance().m_ConnectionString = value;
            }
        }
		#endregion
		#region public niether props nor methods

        internal static string GetConnectionString()
		{
			// An empty value means the file was absent and nothing was assigned. Callers never get
			// an empty string; they get an exception instead.
			if( GetInstance().m_ConnectionString != string.Empty )
				return GetInstance().m_ConnectionString;

			string errMsg = string.Empty;
			// The path is non-empty only when the registry value was found, so only then does the
			// message name the file.
			if( GetInstance().ConfigFile != string.Empty )
			{
				errMsg = string.Format("The connection string has not been set. Config File: {0} does not exist", GetInstance().ConfigFile );
                errMsg += " Please ensure that you have run the Enterprise Server License Tool.";
			}
			else
			{
				errMsg = string.Format("The connection string has not been set." );
                errMsg += " Please ensure that you have run the Enterprise Server License Tool.";
			}
			
			throw new Exception( errMsg );
		}

		private string ConfigFile
		{
			get
			{
				// Empty also means "not resolved yet", so a missing registry entry is looked up
				// again on every access.
				if( m_ConfigFile == string.Empty )
				{
					try
					{
						RegistryKey key = Registry.LocalMachine.OpenSubKey( REGISTRY_LOCATION );
						if( key != null )
						{
							object registryVal = key.GetValue( REGISTRY_VALUE );
							if( registryVal != null )
							{
                                // Trailing backslashes are dropped so exactly one separator is
                                // added. Both "D:\App\" and "D:\App" give "D:\App\config.bin".
                                m_ConfigFile = registryVal.ToString().TrimEnd(@"\".ToCharArray()) + @"\" + FILE_NAME;
							}
						}
					}
					catch( Exception )
					{
                        // Any registry failure leaves the path empty, which File.Exists reports as
                        // not existing.
                        m_ConfigFile = "";
					}
				}
				return m_ConfigFile;
			}
		}
		#endregion
		#region private methods
		private void InitializeValues()
		{
			// Without the file, the connection string and the machine list both stay empty.
			// ValidMachine then returns false for every name.
			if( File.Exists( ConfigFile ) )
			{
				// CREATE FILE ENCRYPTION OBJECT
				XmlDocument xmlDoc		= new XmlDocument();
				FileEncryption encrypter	= new FileEncryption( ENCRYPTION_KEY );
				string contents			= encrypter.DecryptFile( ConfigFile );
				xmlDoc.LoadXml( contents );
				string nodeName			= "//configuration/connection/connectionstring";
				// The decrypted XML must contain this element, and each machine must contain a
				// name element.
				m_ConnectionString		= xmlDoc.SelectSingleNode( nodeName ).InnerText;
				nodeName				= "//configuration/client/machine";
				XmlNodeList machines	= xmlDoc.SelectNodes( nodeName );

                // Cleared first so that loading again cannot duplicate machines.
                m_LicensedMachines.Clear();
                Machine item;
				foreach( XmlNode node in machines )
				{
					item		= new Machine();
					item.Name	= node.SelectSingleNode( "name" ).InnerText;
                    m_LicensedMachines.Add(item);
				}
			}
		}
		/// <summary>
		/// This method determines if the specified machine name is in the machines config list
		/// </summary>
		/// <param name="machineName">The name of the machine </param>
		/// <returns>True if the machine name matches, otherwise false</returns>
        public static bool ValidMachine(string machineName)
        {
            // Names match ignoring case; see MachineCollection.Contains(string).
            return GetLicensedMachines().Contains( machineName );
        }

		/// <summary>
		/// This method retrieves and returns the list of licensed machines.
		/// </summary>
		/// <returns>Collection of licensed machines</returns>
        private static MachineCollection GetLicensedMachines()
		{
			return GetInstance().GetMachines();
		}

        private MachineCollection GetMachines()
		{
			return m_LicensedMachines;
		}


		#endregion
	}
}
