/*
 * Builds WMI connection options and connects a ManagementScope to a namespace on a named machine;
 * ProcessConnectionOptions supplies the options that ConnectionScope takes.
 */
using System.Management;

namespace PLCSketch
{
	/// <summary>
	/// Descrizione di riepilogo per ProcessConnection.
	/// </summary>
	class ProcessConnection
	  {
		public static ConnectionOptions ProcessConnectionOptions()
		{
		ConnectionOptions options = new ConnectionOptions();
		options.Impersonation = ImpersonationLevel.Impersonate;
		options.Authentication = AuthenticationLevel.Default;
		options.EnablePrivileges = true;
		return options;

		}//ProcessConnectionOption

		/// <summary>
		/// path is appended right after the machine name, so it must begin with a backslash:
		/// machine pc1 with \root\cimv2 gives \\pc1\root\cimv2. Connect throws when the machine or
		/// namespace cannot be reached.
		/// </summary>
		public static ManagementScope ConnectionScope(string machineName, ConnectionOptions options,string path)
		{
      
		  ManagementScope connectScope = new ManagementScope();
		  connectScope.Path = new ManagementPath(@"\\" + machineName + path);
		  connectScope.Options = options;
		  connectScope.Connect();
		  return connectScope;
		}//ConnectionScope
	  }//ProcessConnection  
}
