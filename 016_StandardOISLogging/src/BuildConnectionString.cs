using System;

namespace StandardOISLogging
{
	public class BuildConnectionString
	{
		/// <summary>
		/// Values are joined as they stand, so a ';' inside any argument changes the meaning of the
		/// connection string.
		/// </summary>
		public string buildConnection(string sqlServer, string sqlDB, bool sqlTrustedConnection, string sqlUserID, string sqlPassword)
		{
			// Build SQL Connection String from Inputs;
			string connection = "";
				
			try
			{
				// Initialize Locals:
				connection = "";
				
				// Initialize For Two Authentication Modes:
				string authentication = "";
				
				// Figure out the Authentication Mode:
				if(sqlTrustedConnection)
				{
					// With Windows authentication the user ID and password are ignored.
					authentication = "Integrated Security=SSPI";
				}
				else
				{
					authentication = "User ID=" + sqlUserID + ";" + "Password=" + sqlPassword + ";" + "Trusted_Connection=False;";
				}
				
				// Concatenation to generate Connection String:
				connection = "Server=" + sqlServer + ";" + "Database=" + sqlDB + ";" +  authentication;
			}
			catch (Exception)
			{
				throw;
			}
			
			return connection;
		}
	}
}
