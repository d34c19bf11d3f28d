/*
 * Runs one of three stored procedures against a SQL Server database and returns the first column
 * of every result row as a string. GetSQLResults is the main path: it converts an 11-entry
 * positional parameter list, opens a connection through EstablishConnection, and picks the
 * procedure name with getSP. It then binds the subset of parameters that the same numeric ID calls
 * for, reads all rows and closes the connection. TestConnection reuses EstablishConnection only to
 * report whether the connection opened. The connection and reader are held in fields, and the
 * three calling classes shown create a new instance for each call.
 */
using System;
using System.Collections.Generic;
using System.Text;

using System.Data;
using System.Data.SqlClient;


namespace StandardOISLogging
{
    /// <summary>
    /// Holds the connection and the last reader between calls, so EstablishConnection must run
    /// before any command uses sqlConn.
    /// </summary>
    class ExecuteSQL
    {
        /// <summary>
        /// Filled by EstablishConnection from the values that BuildConnectionString.buildConnection
        /// returns.
        /// </summary>
        String sqlConnectionString = "";
        String sqlText = "";

        /// <summary>
        /// Set by EstablishConnection and closed by GetSQLResults and TestConnection before they
        /// return normally.
        /// </summary>
        SqlConnection sqlConn;
        SqlDataReader sqlReader;

        /// <summary>
        /// Delegates building the connection string to BuildConnectionString and then opens the
        /// connection. Both GetSQLResults and TestConnection depend on sqlConn being open once this
        /// returns.
        /// </summary>
        public void EstablishConnection(String sqlServer, String sqlDB, bool sqlTrustedConnection, String sqlUserID, String sqlPassword)
        {
            try
            {
                //Build Connection String
                BuildConnectionString bcs = new BuildConnectionString();

                sqlConnectionString = bcs.buildConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                //Establish Connection
                sqlConn = new SqlConnection(sqlConnectionString);
                // SqlConnection.Open throws when the server cannot be reached or the login is
                // refused, so a bad configuration surfaces here as an exception rather than as a
                // closed state.
                sqlConn.Open();
            }
            catch (Exception)
            {
                // A bare throw passes the original exception on with its stack trace intact.
                throw;
            }
        }

        //Use SP ID to determine selected SP to execute
        public String getSP(int spID)
        {
            // Stays empty when spID matches no case.
            string spReturnString = "";

            // ID 1 is insert, 2 is update and 3 is select. These IDs must match the switch in
            // GetSQLResults, which chooses the parameter set from the same number.
            switch (spID)
            {
                //INSERT
                case 1:
                    {
                        spReturnString = "sp_STANDARD_OIS_LOGGING_Insert";
                        break;
                    }
                //UPDATE
                case 2:
                    {
                        spReturnString = "sp_STANDARD_OIS_LOGGING_Update";
                        break;
                    }
                //SELECT
                case 3:
                    {
                        spReturnString = "sp_STANDARD_OIS_LOGGING_Select";
                        break;
                    }
                default:
                    break;
            }

            return spReturnString;
        }

        /// <summary>
        /// The parameters list is positional and must always hold at least 11 entries, because all
        /// of them are read before the switch whatever spID is. The layout is 0 logging ID, 1
        /// status, 2 stage, 3 policy name, 4 job ID, 5 to 8 custom fields 01 to 04, 9 requires
        /// restart and 10 end. A shorter list throws ArgumentOutOfRangeException.
        /// </summary>
        public List<string> GetSQLResults(int spID, List<string> parameters, String sqlServer, String sqlDB, bool sqlTrustedConnection, String sqlUserID, String sqlPassword)
        {
            try
            {
                // Entry 0 must convert to Int32 even for insert and select, which never send it,
                // so callers with no ID pass "0". A non-numeric value such as "abc" throws
                // FormatException here.
                int sqlCreatedOISLoggingID = Convert.ToInt32(parameters[0]);
                String sqlStatus = parameters[1];
                String sqlStage = parameters[2];
                String sqlPolicyName = parameters[3];
                String sqlJobID = parameters[4];
                String sqlCustomField01 = parameters[5];
                String sqlCustomField02 = parameters[6];
                String sqlCustomField03 = parameters[7];
                String sqlCustomField04 = parameters[8];
                // Entries 9 and 10 must be numeric text such as "1" or "0". "True" would throw
                // FormatException, which is why the callers convert their Booleans to digits
                // first.
                short sqlRequiresRestart = Convert.ToInt16(parameters[9]);
                short sqlEnd = Convert.ToInt16(parameters[10]);

                List<String> logData = new List<string>();

                // The connection is opened only after every entry has converted, so bad input
                // fails before any connection is made.
                EstablishConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                //Build SQL Text with SP
                sqlText = getSP(spID);

                //Establish SQL Command
                SqlCommand sqlCommand = new SqlCommand(sqlText, sqlConn);
                // With CommandType.StoredProcedure the command text is taken as a procedure name,
                // and the parameters below are matched by their @ names.
                sqlCommand.CommandType = CommandType.StoredProcedure;

                //Compile SQL Parameters
                switch (spID)
                {
                    //INSERT
                    case 1:
                        {
                            //Pass along Parameters
                            SqlParameter paramStatus = sqlCommand.Parameters.Add("@Status", SqlDbType.NVarChar, 50);
                            // Insert binds eight values, status through custom field 04. The ID,
                            // restart and end entries are read but not sent.
                            paramStatus.Direction = ParameterDirection.Input;
                            paramStatus.Value = sqlStatus;

                            SqlParameter paramStage = sqlCommand.Parameters.Add("@Stage", SqlDbType.NVarChar, 50);
                            paramStage.Direction = ParameterDirection.Input;
                            paramStage.Value = sqlStage;

                            SqlParameter paramPolicyName = sqlCommand.Parameters.Add("@PolicyName", SqlDbType.NVarChar, 200);
                            paramPolicyName.Direction = ParameterDirection.Input;
                            paramPolicyName.Value = sqlPolicyName;

                            SqlParameter paramJobID = sqlCommand.Parameters.Add("@JobID", SqlDbType.NVarChar, 400);
                            paramJobID.Direction = ParameterDirection.Input;
                            paramJobID.Value = sqlJobID;

                            SqlParameter paramCustomField01 = sqlCommand.Parameters.Add("@CustomField01", SqlDbType.NVarChar, 400);
                            paramCustomField01.Direction = ParameterDirection.Input;
                            paramCustomField01.Value = sqlCustomField01;

                            SqlParameter paramCustomField02 = sqlCommand.Parameters.Add("@CustomField02", SqlDbType.NVarChar, 400);
                            paramCustomField02.Direction = ParameterDirection.Input;
                            paramCustomField02.Value = sqlCustomField02;

                            SqlParameter paramCustomField03 = sqlCommand.Parameters.Add("@CustomField03", SqlDbType.NVarChar, 400);
                            paramCustomField03.Direction = ParameterDirection.Input;
                            paramCustomField03.Value = sqlCustomField03;

                            SqlParameter paramCustomField04 = sqlCommand.Parameters.Add("@CustomField04", SqlDbType.NVarChar, 400);
                            paramCustomField04.Direction = ParameterDirection.Input;
                            paramCustomField04.Value = sqlCustomField04;

                            break;
                        }
                    //UPDATE
                    case 2:
                        {
                            // Update binds all eleven values and identifies the record through
                            // @OISLoggingID, taken from entry 0.
                            SqlParameter paramCreatedOISLoggingID = sqlCommand.Parameters.Add("@OISLoggingID", SqlDbType.Int, 32);
                            paramCreatedOISLoggingID.Direction = ParameterDirection.Input;
                            paramCreatedOISLoggingID.Value = sqlCreatedOISLoggingID;

                            SqlParameter paramStatus = sqlCommand.Parameters.Add("@Status", SqlDbType.NVarChar, 50);
                            paramStatus.Direction = ParameterDirection.Input;
                            paramStatus.Value = sqlStatus;

                            SqlParameter paramStage = sqlCommand.Parameters.Add("@Stage", SqlDbType.NVarChar, 50);
                            paramStage.Direction = ParameterDirection.Input;
                            paramStage.Value = sqlStage;

                            SqlParameter paramPolicyName = sqlCommand.Parameters.Add("@PolicyName", SqlDbType.NVarChar, 200);
                            paramPolicyName.Direction = ParameterDirection.Input;
                            paramPolicyName.Value = sqlPolicyName;

                            SqlParameter paramJobID = sqlCommand.Parameters.Add("@JobID", SqlDbType.NVarChar, 400);
                            paramJobID.Direction = ParameterDirection.Input;
                            paramJobID.Value = sqlJobID;

                            SqlParameter paramCustomField01 = sqlCommand.Parameters.Add("@CustomField01", SqlDbType.NVarChar, 400);
                            paramCustomField01.Direction = ParameterDirection.Input;
                            paramCustomField01.Value = sqlCustomField01;

                            SqlParameter paramCustomField02 = sqlCommand.Parameters.Add("@CustomField02", SqlDbType.NVarChar, 400);
                            paramCustomField02.Direction = ParameterDirection.Input;
                            paramCustomField02.Value = sqlCustomField02;

                            SqlParameter paramCustomField03 = sqlCommand.Parameters.Add("@CustomField03", SqlDbType.NVarChar, 400);
                            paramCustomField03.Direction = ParameterDirection.Input;
                            paramCustomField03.Value = sqlCustomField03;

                            SqlParameter paramCustomField04 = sqlCommand.Parameters.Add("@CustomField04", SqlDbType.NVarChar, 400);
                            paramCustomField04.Direction = ParameterDirection.Input;
                            paramCustomField04.Value = sqlCustomField04;

                            // The restart and end flags go to the server as Bit from the 0 or 1
                            // values converted earlier.
                            SqlParameter paramRequiresRestart = sqlCommand.Parameters.Add("@RequiresRestart", SqlDbType.Bit);
                            paramRequiresRestart.Direction = ParameterDirection.Input;
                            paramRequiresRestart.Value = sqlRequiresRestart;

                            SqlParameter paramEnd = sqlCommand.Parameters.Add("@End", SqlDbType.Bit);
                            paramEnd.Direction = ParameterDirection.Input;
                            paramEnd.Value = sqlEnd;
                            break;
                        }
                    //SELECT
                    case 3:
                        {
                            // Select binds only @RequiresRestart from entry 9, and every other
                            // entry is ignored.
                            SqlParameter paramRequiresRestart = sqlCommand.Parameters.Add("@RequiresRestart", SqlDbType.Bit);
                            paramRequiresRestart.Direction = ParameterDirection.Input;
                            paramRequiresRestart.Value = sqlRequiresRestart;
                            break;
                        }
                    // Any other spID adds no parameters.
                    default:
                        break;
                }

                //Execute SQL
                sqlReader = sqlCommand.ExecuteReader();

                // Read advances one row at a time until it returns false, so a procedure that
                // returns no rows yields an empty list.
                while (sqlReader.Read())
                {
                    // Only column 0 is read, and it must hold non-null character data or GetString
                    // throws. The callers split this string on ';' into fields.
                    logData.Add(sqlReader.GetString(0));
                }

                // The connection is closed only after every row has been copied into logData.
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
                if (sqlReader != null)
                {
                    sqlReader.Close();
                }

                return logData;
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Opens a connection and returns one of two fixed messages. Open failures throw from
        /// EstablishConnection instead of returning a message, so "SQL Connection Failed" is
        /// produced only when Open returns but the state is not Open.
        /// </summary>
        public String TestConnection(String sqlServer, String sqlDB, bool sqlTrustedConnection, String sqlUserID, String sqlPassword)
        {
            try
            {
                String connectionTest = "";
                EstablishConnection(sqlServer, sqlDB, sqlTrustedConnection, sqlUserID, sqlPassword);

                if (sqlConn.State == ConnectionState.Open)
                {
                    connectionTest = "SQL Connection Successful";
                }
                else
                {
                    connectionTest = "SQL Connection Failed";
                }

                //Cleanup
                if (sqlConn != null)
                {
                    sqlConn.Close();
                }
                // sqlReader is assigned only by GetSQLResults, so on an instance used only for
                // this test it stays null and is skipped.
                if (sqlReader != null)
                {
                    sqlReader.Close();
                }

                return connectionTest;
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
