/*
 * Wraps ADO.NET SqlClient calls for the Pellelix objects. Each public operation calls
 * EstablishConnection first, which builds a connection string with BuildConnectionString and opens
 * a SqlConnection kept in a field. The operation then runs one command on that connection and
 * closes it. The connection, reader and command text are instance fields, so calls on one instance
 * must not overlap. GetSQLResults runs a stored procedure selected by numeric ID through getSP;
 * ExecuteSQLScript and ExecuteSQLforXML run text supplied by the caller, and TestConnection only
 * opens the connection.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.Sql;
using System.Data.SqlClient;

namespace OISMSSQL
{
    /// <summary>
    /// Has no access modifier, so it is internal to the assembly; the Pellelix objects create and
    /// call it.
    /// </summary>
    class ExecuteSQL
    {
        string sqlConnectionString = "";
        string sqlText = "";
        /// <summary>
        /// Replaced on every EstablishConnection call.
        /// </summary>
        SqlConnection sqlConn;
        /// <summary>
        /// Assigned only by GetSQLResults for IDs 1 and 2; the other methods close it if an earlier
        /// call on the same instance left it set.
        /// </summary>
        SqlDataReader sqlReader;

        /// <summary>
        /// Opens a new connection on each call; errors from Open, such as an unreachable server or
        /// a failed login, propagate to the caller.
        /// </summary>
        public void EstablishConnection(string sqlServer, string sqlDB, bool sqlTrustedConnection, string sqlUserID, string sqlPassword)
        {
            try
            {
                BuildConnectionString bcs = new BuildConnectionString();
                sqlConnectionString = bcs.buildConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);
                // Create and Open Connection to the Pellelix Database
                sqlConn = new SqlConnection(sqlConnectionString);
                // Open the Connection
                sqlConn.Open();
            }
            catch
            {
                throw;
            }

        }

        //Grabs the SP set to Default for OIS Actions
        public string getSP(int spID)
        {
            // This local shadows the field. IDs 1 and 3 map to the same procedure, and any other
            // ID returns an empty string.
            string sqlText = "";
            switch (spID)
            {
                case 1:  sqlText = "sp_GetOISVariableInfo";
                    break;
                case 2:  sqlText = "sp_UpdateOISVariableValue";
                    break;
                case 3:  sqlText = "sp_GetOISVariableInfo";
                    break;
            }
            return sqlText;
        }

        /// <summary>
        /// parameters is "first;second" for IDs 2 and 3 and is ignored for ID 1. The result holds
        /// the first column of every row for IDs 1 and 2, or the single output parameter for ID 3.
        /// </summary>
        public List<string> GetSQLResults(int spID, string parameters, string sqlServer, string sqlDB, bool sqlTrustedConnection, string sqlUserID, string sqlPassword)
        {
            try
            {
                List<string> results = new List<string>();
                string varResults = "";

                EstablishConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);
                // Sets the field, not a local, so later calls on this instance overwrite it.
                sqlText = getSP(spID);

                // Creates the sqlCommand for executing a stored procedure in Transact SQL on the Pellelix Database
                SqlCommand sqlCmd = new SqlCommand(sqlText, sqlConn);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                
                if ((spID == 2) || (spID == 3))
                {
                    // There must be at least two parts or indexing throws. Example: "1;AB12" gives
                    // first part "1" and second part "AB12", each trimmed; any text after a second
                    // semicolon is not sent.
                    string[] parameterArray = parameters.Split(';');
                    string varGUID = parameterArray[0].Trim();
                    string newVarValue = parameterArray[1].Trim();
                    if (spID == 2)
                    {
                        // Sized 36, the length of a GUID written in its standard hyphenated form.
                        SqlParameter paramVariableGUID = sqlCmd.Parameters.Add("@VariableGUID",SqlDbType.NVarChar, 36);
                        paramVariableGUID.Direction = ParameterDirection.Input;
                        paramVariableGUID.Value = varGUID;

                        SqlParameter paramNewVariableValue = sqlCmd.Parameters.Add("@NewVariableValue", SqlDbType.NVarChar, 4000);
                        paramNewVariableValue.Direction = ParameterDirection.Input;
                        paramNewVariableValue.Value = newVarValue;
                    }
                    else if (spID == 3)
                    {
                        SqlParameter paramExecType = sqlCmd.Parameters.Add("@ExecType", SqlDbType.Int);
                        paramExecType.Direction = ParameterDirection.Input;
                        // For ID 3 the first part is the integer exec type; Convert.ToInt32 throws
                        // FormatException if it is not numeric.
                        paramExecType.Value = Convert.ToInt32(varGUID);

                        SqlParameter paramVariableGUID = sqlCmd.Parameters.Add("@VariableGUID", SqlDbType.NVarChar, 36);
                        paramVariableGUID.Direction = ParameterDirection.Input;
                        // For ID 3 the second part becomes the GUID parameter.
                        paramVariableGUID.Value = newVarValue;

                        SqlParameter paramVariableResults = sqlCmd.Parameters.Add("@VarResults", SqlDbType.NVarChar, 4000);
                        // Output-only parameter; its value can be read only after the command has
                        // executed.
                        paramVariableResults.Direction = ParameterDirection.Output;
                    }
                }

                if ((spID == 1) || (spID == 2))
                {
                    sqlReader = sqlCmd.ExecuteReader();
                    while (sqlReader.Read())
                    {
                        // GetString(0) throws if the first column is NULL or not a string.
                        results.Add(sqlReader.GetString(0));
                    }
                }
                else if (spID == 3)
                {
                    sqlCmd.ExecuteNonQuery();
                    // The cast throws InvalidCastException if the procedure leaves the output
                    // parameter as DBNull.
                    varResults = (string)sqlCmd.Parameters["@VarResults"].Value;
                    results.Add(varResults);
                }

                // Cloese the Connection to the Pellelix Database
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
                // Close the reader when done reading.
                if (sqlReader != null)
                {
                    sqlReader.Close();
                }

                return results;

            }
            catch
            {
                throw;
            }
            finally
            {
                // Runs on both success and failure, so a command that throws still releases its
                // connection; closing an already closed SqlConnection does nothing.
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
            }
        }

        /// <summary>
        /// Runs the whole text as one command and returns a status string; SQL errors are rethrown.
        /// </summary>
        public string ExecuteSQLScript(string sqlScriptText, string sqlServer, string sqlDB, bool sqlTrustedConnection, string sqlUserID, string sqlPassword)
        {
            try
            {
                Int32 retCount = 0;
                string sqlResults = "Script Execution Complete";

                EstablishConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);
                
                SqlCommand sqlCmd = new SqlCommand(sqlScriptText, sqlConn);
                // ExecuteNonQuery returns the rows affected by INSERT, UPDATE and DELETE
                // statements and -1 when no row count applies.
                retCount = sqlCmd.ExecuteNonQuery();

                // Example: a script with only CREATE or DROP statements returns -1 and gives
                // "Script Execution Complete :: Drop/Create Successful", while an UPDATE of 3 rows
                // gives "... :: Rows Affected: 3".
                if (retCount == -1)
                {
                    sqlResults = sqlResults + " :: Drop/Create Successful";
                }
                else
                {
                    sqlResults = sqlResults + " :: Rows Affected: " + retCount;
                }

                // Cloese the Connection to the Pellelix Database
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
                // Close the reader when done reading.
                if (sqlReader != null)
                {
                    sqlReader.Close();
                }

                return sqlResults;

            }
            catch
            {
                throw;
            }
            finally
            {
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
            }
        }

        /// <summary>
        /// Reports whether the connection opened; no command is run.
        /// </summary>
        public string TestConnection(string sqlServer, string sqlDB, bool sqlTrustedConnection, string sqlUserID, string sqlPassword)
        {
            try
            {
                string sqlResults = "";

                EstablishConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                // A failed Open throws out of EstablishConnection, so the "Failed" text is
                // returned only if Open completes without leaving the state Open.
                if (sqlConn.State == ConnectionState.Open)
                {
                    sqlResults = "SQL Connection Successful";
                }
                else
                {
                    sqlResults = "SQL Connection Failed";
                }
                
                // Cloese the Connection to the Pellelix Database
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
                // Close the reader when done reading.
                if (sqlReader != null)
                {
                    sqlReader.Close();
                }

                return sqlResults;

            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Fills a DataSet from the query and returns it as XML, also writing it to xmlOutputFile
        /// unless that argument is the literal string "false".
        /// </summary>
        public string ExecuteSQLforXML(string sqlQueryText, string dataSetName, string xmlOutputFile, string sqlServer, string sqlDB, bool sqlTrustedConnection, string sqlUserID, string sqlPassword)
        {
            try
            {
                string varResults = "";

                EstablishConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                SqlDataAdapter a = new SqlDataAdapter(sqlQueryText, sqlConn);
                DataSet ds = new DataSet();
                // The DataSet name becomes the XML root element: the name "Orders" gives
                // <Orders><Table>...</Table></Orders>, and each further result set is named
                // Table1, Table2 and so on.
                ds.DataSetName = dataSetName;
                // Fill uses the connection that is already open and leaves it open, so the Close
                // below is still needed.
                a.Fill(ds);
                // "false" is the value GenerateXMLfromMSSQL passes when file output is off.
                if (xmlOutputFile != "false")
                {
                    // WriteXml creates the file or overwrites an existing one at that path.
                    ds.WriteXml(xmlOutputFile);
                }
                varResults = ds.GetXml();

                // Cloese the Connection to the Pellelix Database
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
                // Close the reader when done reading.
                if (sqlReader != null)
                {
                    sqlReader.Close();
                }

                return varResults;

            }
            catch
            {
                throw;
            }
        }    

    }
}
