/*
 * A WPF settings window that keeps SQL Server connection and stored-procedure settings in
 * application Settings, lists policy rows from the database, and runs a delete or restore
 * procedure on the selected row. The constructor copies saved settings into the text boxes, and
 * ConnectionStringValue builds every connection string from the current box contents and the
 * password box. RefreshPolicies fills the list box with "date | name | id" strings. ExecuteProc
 * parses the id back out of the selected string and starts the procedure asynchronously, with a
 * DispatcherTimer stepping a progress bar and most buttons disabled until Fin re-enables them and
 * refreshes the list. ExecuteProc and Fin share the command and connection through the cmd and
 * conn2 fields, and most handlers report through LogMessageToFile and message boxes.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Shapes;
using System.Data.SqlClient;
using System.Windows.Threading;
using System.Windows.Markup;
using System.Threading;



// For ConfigurationManager
using System.Configuration;

using System.Runtime.InteropServices;

namespace RecycleBinPellelix
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        private BackgroundWorker fileSearchBGWorker = new BackgroundWorker();

        protected List<PellelixPolicies> TmpList2;
        /// <summary>
        /// Tick counter that drives the progress bar. ExecuteProc resets it to zero and timer_Tick
        /// wraps it.
        /// </summary>
        int count;
        /// <summary>
        /// Connection for the outstanding asynchronous procedure call. ExecuteProc opens it, and
        /// either Fin's dispatched callback or ExecuteProc's catch blocks close it and set it back
        /// to null.
        /// </summary>
        private SqlConnection conn2;
        /// <summary>
        /// Command for the same asynchronous call; Fin needs it to call EndExecuteNonQuery, so it
        /// must stay set until then.
        /// </summary>
        private SqlCommand cmd;
        /// <summary>
        /// Progress timer, created anew for each procedure call and passed as the async state
        /// object.
        /// </summary>
        DispatcherTimer timer;
        /// <summary>
        /// Log folder path last computed by LogMessageToFile, with its backslashes doubled and a
        /// trailing separator added.
        /// </summary>
        string strPath = "";

        private delegate void SimpleDelegate();

        /// <summary>
        /// One row from the policy query. All three values are kept as strings because they are
        /// read through Convert.ToString, which turns a DBNull column into an empty string.
        /// </summary>
        public class PellelixPolicies
        {
            private string _DateTime;
            public string DateTime
            {
                get
                {
                    return _DateTime;
                }
                set
                {
                    _DateTime = value;
                }
            }
            private string _Name;
            public string Name
            {
                get
                {
                    return _Name;
                }
                set
                {
                    _Name = value;
                }
            }
            private string _UniqueID;
            public string UniqueID
            {
                get
                {
                    return _UniqueID;
                }
                set
                {
                    _UniqueID = value;
                }
            }
        }

        /// <summary>
        /// The password is not among the saved settings, so the password box starts empty and must
        /// be filled before any SQL Server authentication connect.
        /// </summary>
        public MainWindow()
        {
            InitializeComponent();
            tbSQLSrvName.Text = RecycleBinPellelix.Properties.Settings.Default.ServerName.ToString();
            tbDBName.Text = RecycleBinPellelix.Properties.Settings.Default.DBName.ToString();
            tbDomain.Text = RecycleBinPellelix.Properties.Settings.Default.Domain.ToString();
            tbUserName.Text = RecycleBinPellelix.Properties.Settings.Default.UserName.ToString();
            tbPathLog.Text = RecycleBinPellelix.Properties.Settings.Default.PathLog.ToString();
            tbStoreProc.Text = RecycleBinPellelix.Properties.Settings.Default.ProcStoreName.ToString();
            tbProcStoreParameter.Text = RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameter.ToString();
            rbLoggingTrue.IsChecked = RecycleBinPellelix.Properties.Settings.Default.EnableLogging;
            tbLogName.Text = RecycleBinPellelix.Properties.Settings.Default.LogName.ToString();
            tbProcStoreParameterRestore.Text = RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameterRestore.ToString();
            tbStoreProcRestore.Text = RecycleBinPellelix.Properties.Settings.Default.ProcStoreNameRestore.ToString();
            tbTimeOut.Text = RecycleBinPellelix.Properties.Settings.Default.TimeOut.ToString();

            // Both handlers are called with null arguments to apply the loaded radio-button states
            // once every control exists. Their null guards cover calls made while the XAML is
            // still loading, before the controls they change are created.
            rbServerAuth_Checked(null, null);
            rbLogging_Checked(null, null);
        }

        private static void OnChanged(object sender, FileSystemEventArgs e)
        {
            MessageBox.Show(e.FullPath.ToString() + " is changed!");
        }

        protected void RadioButton_CheckedChanged(object sender, EventArgs e)
        {
            RadioButton rdo = (RadioButton)sender;
        }

        /// <summary>
        /// Shows the user name and password fields only while SQL Server authentication is
        /// selected. It is also called directly from the constructor with null arguments.
        /// </summary>
        private void rbServerAuth_Checked(object sender, RoutedEventArgs e)
        {
            if (tbUserName != null)
            {
                Visibility visiblity = (rbServerAuth.IsChecked.Value) ? Visibility.Visible : Visibility.Collapsed;
                tbUserName.Visibility = visiblity;
                pwdBox.Visibility = visiblity;
                labelUserName.Visibility = visiblity;
                labelUserPassword.Visibility = visiblity;
            }
        }

        /// <summary>
        /// Shows the log folder, log name and browse controls only while logging is selected.
        /// LogMessageToFile checks the same radio button.
        /// </summary>
        private void rbLogging_Checked(object sender, RoutedEventArgs e)
        {
            if (tbPathLog != null)
            {
                Visibility visiblity = (rbLoggingTrue.IsChecked.Value) ? Visibility.Visible : Visibility.Collapsed;
                tbPathLog.Visibility = visiblity;
                tbLogName.Visibility = visiblity;
                labelPathLog.Visibility = visiblity;
                labelLogName.Visibility = visiblity;
                btDirBrowser.Visibility = visiblity;
            }
        }

        /// <summary>
        /// Copies every box into Settings and saves them. The password and the authentication
        /// choice are not written.
        /// </summary>
        private void btUpdateConfig_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                RecycleBinPellelix.Properties.Settings.Default.ServerName = tbSQLSrvName.Text;
                RecycleBinPellelix.Properties.Settings.Default.DBName = tbDBName.Text;
                RecycleBinPellelix.Properties.Settings.Default.Domain = tbDomain.Text;
                RecycleBinPellelix.Properties.Settings.Default.UserName = tbUserName.Text;
                RecycleBinPellelix.Properties.Settings.Default.PathLog = tbPathLog.Text;
                RecycleBinPellelix.Properties.Settings.Default.ProcStoreName = tbStoreProc.Text;
                RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameter = tbProcStoreParameter.Text;
                RecycleBinPellelix.Properties.Settings.Default.LogName = tbLogName.Text;
                RecycleBinPellelix.Properties.Settings.Default.EnableLogging = (bool)(rbLoggingTrue.IsChecked);
                RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameterRestore = tbProcStoreParameterRestore.Text;
                RecycleBinPellelix.Properties.Settings.Default.ProcStoreNameRestore = tbStoreProcRestore.Text;
                // A timeout that is not an integer makes Convert throw before Save. Nothing is
                // written to disk, but the values assigned above remain changed in memory for this
                // run.
                RecycleBinPellelix.Properties.Settings.Default.TimeOut = Convert.ToInt32(tbTimeOut.Text);
                RecycleBinPellelix.Properties.Settings.Default.Save();
                MessageBox.Show("New configuration has been saved", "Success");
                // Logging runs after Save, and LogMessageToFile reads the saved PathLog and
                // LogName, so these lines go to the newly chosen log file.
                LogMessageToFile("Configuration has been modified");
                LogMessageToFile("ServerName: " + RecycleBinPellelix.Properties.Settings.Default.ServerName.ToString());
                LogMessageToFile("DBName: " + RecycleBinPellelix.Properties.Settings.Default.DBName.ToString());
                if ((bool)(rbWindowsAuth.IsChecked))
                {
                    LogMessageToFile("SQL connection: " + rbWindowsAuth.Content);
                    LogMessageToFile("UserName: " + System.Windows.Forms.SystemInformation.UserName);
                }
                else
                {
                    LogMessageToFile("SQL connection: " + rbServerAuth.Content);
                    LogMessageToFile("UserName: " + RecycleBinPellelix.Properties.Settings.Default.UserName.ToString());
                    LogMessageToFile("Password: **********");
                }
                LogMessageToFile("Domain: " + RecycleBinPellelix.Properties.Settings.Default.Domain.ToString());
                LogMessageToFile("TimeOut: " + RecycleBinPellelix.Properties.Settings.Default.TimeOut.ToString());
                LogMessageToFile("ProcStoreName (empty policy): " + RecycleBinPellelix.Properties.Settings.Default.ProcStoreName.ToString());
                LogMessageToFile("ProcStoreName (restore policy): " + RecycleBinPellelix.Properties.Settings.Default.ProcStoreNameRestore.ToString());
                LogMessageToFile("ProcStoreParameter: " + RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameter.ToString());
                if (rbLoggingTrue.IsChecked == true)
                {
                    LogMessageToFile("Logging is enabled");
                    LogMessageToFile("PathLog: " + RecycleBinPellelix.Properties.Settings.Default.PathLog.ToString());
                    LogMessageToFile("LogName: " + RecycleBinPellelix.Properties.Settings.Default.LogName.ToString());
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error - Saving configuration");
                LogMessageToFile("Error - Saving configuration: " + ex.Message);
            }
        }

        public virtual string ConnectionString { get; set; }

        /// <summary>
        /// Builds the string from the current box values rather than the saved settings. With Async
        /// true it adds Asynchronous Processing=true, which System.Data.SqlClient on the .NET
        /// Framework requires before BeginExecuteNonQuery can be used. If formatting throws, the
        /// error is reported and null is returned.
        /// </summary>
        public string ConnectionStringValue(bool rbWindowsAuth, bool Async)
        {
            string sConnect = null;
            try
            {
                if (Async == true)
                {
                    if (rbWindowsAuth == true)
                    {
                        sConnect = string.Format(
                            "Data Source={0};Initial Catalog={1};Integrated Security={2};Asynchronous Processing={3}",
                            tbSQLSrvName.Text, tbDBName.Text, "SSPI", "true");
                        LogMessageToFile("Connection string: " + sConnect + ";Asynchronous Processing=true");
                    }
                    else
                    {
                        sConnect = string.Format(
                            "Data Source={0};Initial Catalog={1};User ID={2};Password={3};Asynchronous Processing={4}",
                            tbSQLSrvName.Text, tbDBName.Text, tbUserName.Text, pwdBox.Password, "true");
                        // The logged copy replaces the password with asterisks, while sConnect
                        // keeps the real password.
                        LogMessageToFile("Connection string: Data Source=" + tbSQLSrvName.Text + ";Initial Catalog=" + tbDBName.Text + ";User ID=" + tbUserName.Text + ";Password=**********;Asynchronous Processing=true");
                    }
                }
                else
                {
                    if (rbWindowsAuth == true)
                    {
                        sConnect = string.Format(
                            "Data Source={0};Initial Catalog={1};Integrated Security={2}",
                            tbSQLSrvName.Text, tbDBName.Text, "SSPI");
                        LogMessageToFile("Connection string: " + sConnect);
                    }
                    else
                    {
                        sConnect = string.Format(
                            "Data Source={0};Initial Catalog={1};User ID={2};Password={3}",
                            tbSQLSrvName.Text, tbDBName.Text, tbUserName.Text, pwdBox.Password);
                        LogMessageToFile("Connection string: Data Source=" + tbSQLSrvName.Text + ";Initial Catalog=" + tbDBName.Text + ";User ID=" + tbUserName.Text + ";Password=**********");
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Connection string - Error");
                LogMessageToFile("Connection string error: " + ex.Message);
            }
            return sConnect;
        }

        /// <summary>
        /// Opens and closes a throwaway synchronous connection on the UI thread. The window stays
        /// unresponsive until Open succeeds or fails.
        /// </summary>
        public void btTestConnection_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string conString = ConnectionStringValue((bool)rbWindowsAuth.IsChecked, false);
                SqlConnection conn = new SqlConnection(conString);
                conn.Open();
                LogMessageToFile("Sucess - Test SQL connection (state): " + conn.State);
                MessageBox.Show("Test SQL connection OK", "Sucess");
                conn.Close();
                LogMessageToFile("Sucess - Test SQL connection (state): " + conn.State);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Test SQL connection - Error");
                LogMessageToFile("Test connection error: " + ex.Message);
            }
        }

        /// <summary>
        /// If the dialog is cancelled, the log folder box keeps its path.
        /// </summary>
        private void btDirBrowser_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var dialog = new System.Windows.Forms.FolderBrowserDialog();
                var chosen = dialog.ShowDialog();

                var configFile = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                if (chosen == System.Windows.Forms.DialogResult.OK) tbPathLog.Text = dialog.SelectedPath;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "DialogBox error");
                LogMessageToFile("DialogBox error: " + ex.Message);
            }
        }

        /// <summary>
        /// Writes only while the logging radio button is checked at the moment of the call,
        /// regardless of the saved EnableLogging value. The folder comes from the saved PathLog,
        /// not from the text box.
        /// </summary>
        private void LogMessageToFile(string message)
        {
            try
            {
                if (rbLoggingTrue.IsChecked == true)
                {
                    if (RecycleBinPellelix.Properties.Settings.Default.PathLog.ToString().EndsWith(@"\"))
                    {
                        // Example: PathLog "C:\Logs" gives "C:\\Logs\\", which Path.Combine joins
                        // with LogName "app.log" into "C:\\Logs\\app.log".
                        strPath = RecycleBinPellelix.Properties.Settings.Default.PathLog.ToString().Replace(@"\", @"\\");
                    }
                    else
                    {
                        strPath = RecycleBinPellelix.Properties.Settings.Default.PathLog.ToString().Replace(@"\", @"\\");
                        strPath = strPath + @"\\";
                    }
                    StreamWriter ElLogFile = File.AppendText(System.IO.Path.Combine(strPath, RecycleBinPellelix.Properties.Settings.Default.LogName.ToString()));
                    // Each entry is the current time in the culture's general date/time format, a
                    // colon, the message and a closing period.
                    string Line = string.Format("{0:G}: {1}.", System.DateTime.Now, message);
                    ElLogFile.WriteLine(Line);
                    ElLogFile.Close();
                }
            }
            catch (Exception ex)
            {
                // A failure here is reported only by a message box, so a bad log path raises one
                // box for every log call that follows.
                MessageBox.Show(ex.Message, "Generate Logs - Error");
            }
        }

        /// <summary>
        /// The list must be emptied first because RefreshPolicies only appends entries.
        /// </summary>
        private void btConnect_Click(object sender, RoutedEventArgs e)
        {
            lbDeletedPolicies.Items.Clear();
            lbDeletedPolicies.Items.Clear();

            RefreshPolicies();
        }

        /// <summary>
        /// Runs the saved SQLQuery synchronously on the UI thread. The query must return
        /// LastModified, Name and UniqueID columns; a missing column makes the reader indexer
        /// throw, which is caught and reported below.
        /// </summary>
        private void RefreshPolicies()
        {
            try
            {
                LogMessageToFile("Refresh listbox of policies that can be deleted or restored");
                List<PellelixPolicies> TmpList = new List<PellelixPolicies>();
                var conString = ConnectionStringValue((bool)rbWindowsAuth.IsChecked, false);

                using (SqlConnection conn = new SqlConnection(conString))
                {
                    conn.Open();
                    LogMessageToFile("Connection to Pellelix DB: " + conn.State);
                    using (var command = conn.CreateCommand())
                    {
                        LogMessageToFile("SQL Query to be displayed: " + RecycleBinPellelix.Properties.Settings.Default.SQLQuery.ToString());
                        command.CommandText = RecycleBinPellelix.Properties.Settings.Default.SQLQuery.ToString();

                        using (var dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // Logged once for every row read, not once per query.
                                LogMessageToFile("Number of datareader field : " + dr.VisibleFieldCount);
                                PellelixPolicies policy = new PellelixPolicies();
                                policy.DateTime = Convert.ToString(dr["LastModified"]);
                                policy.Name = Convert.ToString(dr["Name"]);
                                policy.UniqueID = Convert.ToString(dr["UniqueID"]);
                                TmpList.Add(policy);
                            }
                            dr.Close();
                        }

                        if (TmpList.Count > 0)
                        {
                            foreach (PellelixPolicies p in TmpList)
                            {
                                if (p.UniqueID != null)
                                {
                                    LogMessageToFile("Policy displayed : " + p.DateTime + "|" + p.Name + "|" + p.UniqueID);
                                    // This "date | name | id" layout is what ExecuteProc parses.
                                    // The id must stay the last '|'-separated field.
                                    lbDeletedPolicies.Items.Add(p.DateTime + " | " + p.Name + " | " + p.UniqueID);
                                }
                            }
                        }
                        else
                        {
                            // The placeholder entry can still be selected. ExecuteProc then fails
                            // to parse an id from it.
                            LogMessageToFile("No policy is flagged as deleted");
                            lbDeletedPolicies.Items.Add("No policy is flagged as deleted");
                        }
                    }
                    conn.Close();
                    LogMessageToFile("Connection to Pellelix DB: " + conn.State);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Pellelix SQL connection - Error");
                LogMessageToFile("Pellelix SQL connection: " + ex.Message);
            }
        }

        /// <summary>
        /// With nothing selected, SelectedItem is null and the confirmation text throws, which ends
        /// in the catch below. The async connection string is required because ExecuteProc uses
        /// BeginExecuteNonQuery.
        /// </summary>
        private void btDelete_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                System.Windows.Forms.DialogResult result = System.Windows.Forms.MessageBox.Show("Do you really want to delete policy: " + lbDeletedPolicies.SelectedItem.ToString() + "?", "Delete policy", System.Windows.Forms.MessageBoxButtons.YesNo);

                if (result == System.Windows.Forms.DialogResult.Yes)
                {
                    string conString = ConnectionStringValue((bool)rbWindowsAuth.IsChecked, true);
                    ExecuteProc(conString, RecycleBinPellelix.Properties.Settings.Default.ProcStoreName.ToString());
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Delete Policy action - Error");
                LogMessageToFile("Delete Policy action - Error: " + ex.Message);
            }
        }

        private void btRestore_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                System.Windows.Forms.DialogResult result = System.Windows.Forms.MessageBox.Show("Do you really want to restore policy: " + lbDeletedPolicies.SelectedItem.ToString() + "?", "Restore policy", System.Windows.Forms.MessageBoxButtons.YesNo);

                if (result == System.Windows.Forms.DialogResult.Yes)
                {
                    string conString = ConnectionStringValue((bool)rbWindowsAuth.IsChecked, true);

                    // Restore passes the id under the same ProcStoreParameter name that delete
                    // uses. ProcStoreParameterRestore is saved but not read here.
                    ExecuteProc(conString, RecycleBinPellelix.Properties.Settings.Default.ProcStoreNameRestore.ToString());
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Restore Policy action - Error");
                LogMessageToFile("Restore Policy action - Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Starts the procedure and returns without waiting, so the UI stays live. Completion is
        /// handled in Fin. Every failure before the call starts is only logged, and the cmd and
        /// conn2 fields are cleared.
        /// </summary>
        private void ExecuteProc(string ConnectionStringVal, string StoredProc)
        {
            // Created before the try so that every catch block can close it.
            conn2 = new SqlConnection(ConnectionStringVal);
            try
            {
                conn2.Open();
                LogMessageToFile("Connection to Pellelix DB: " + conn2.State);
                cmd = conn2.CreateCommand();
                // Restarting at zero makes the progress bar begin empty for each call.
                count = 0;
                LogMessageToFile("StoredProc used: " + StoredProc);
                string[] keywords = lbDeletedPolicies.SelectedItem.ToString().Split('|');
                // The last '|'-separated field of the list entry is the policy id (a name may hold
                // '|'); entries are built as "date | name | id", so the split leaves a leading space,
                // which the Guid parser tolerates. The placeholder entry "No policy is flagged as
                // deleted" holds no id and throws here, ending in the generic catch below.
                Guid tmpGUID = new Guid(keywords[keywords.Length - 1].ToString());
                LogMessageToFile("StoredProc paramater (Policy): " + lbDeletedPolicies.SelectedItem.ToString());
                cmd.CommandText = (StoredProc);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                // The saved TimeOut, in seconds, bounds the server call. When it expires, the
                // error surfaces from EndExecuteNonQuery in Fin.
                cmd.CommandTimeout = Convert.ToInt32(RecycleBinPellelix.Properties.Settings.Default.TimeOut.ToString());
                string param = RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameter.ToString();
                // AddWithValue with a Guid sends a uniqueidentifier. The procedures built by
                // CreateSP declare the parameter as nvarchar(100), so the server converts the
                // value.
                cmd.Parameters.AddWithValue(param, tmpGUID);
                // The timer runs on the UI dispatcher, so its ticks can update the progress bar
                // directly while the command runs.
                timer = new DispatcherTimer();
                timer.Interval = TimeSpan.FromSeconds(1);
                timer.Tick += new EventHandler(timer_Tick);
                timer.Start();
                // The timer is passed as the async state. Fin is called on a worker thread when
                // the command finishes, and the returned IAsyncResult is not kept.
                IAsyncResult result = (cmd.BeginExecuteNonQuery(new AsyncCallback(Fin), timer));
                // The buttons are disabled only after the call has started. If
                // BeginExecuteNonQuery throws, they stay enabled.
                btTestConnection.IsEnabled = false;
                btCreateStoredProc.IsEnabled = false;
                btUpdateConfig.IsEnabled = false;
                btResetDisplay.IsEnabled = false;
                btViewRestoreSP.IsEnabled = false;
                btViewDeleteSP.IsEnabled = false;
                btDelete.IsEnabled = false;
                btRestore.IsEnabled = false;
                btConnect.IsEnabled = false;
                LogMessageToFile("Connection to Pellelix DB: " + conn2.State);
            }
            catch (SqlException e)
            {
                if (cmd != null)
                {
                    cmd.Dispose();
                    cmd = null;
                }
                if (conn2 != null)
                {
                    conn2.Close();
                    conn2 = null;
                }
                LogMessageToFile("Error : " + e.Number + '-' + e.Message);
            }
            catch (InvalidOperationException e)
            {
                if (cmd != null)
                {
                    cmd.Dispose();
                    cmd = null;
                }
                if (conn2 != null)
                {
                    conn2.Close();
                    conn2 = null;
                }
                LogMessageToFile("Error : " + e.Message);
            }
            catch (Exception e)
            {
                if (cmd != null)
                {
                    cmd.Dispose();
                    cmd = null;
                }
                if (conn2 != null)
                {
                    conn2.Close();
                    conn2 = null;
                }
                LogMessageToFile("Error : " + e.Message);
            }
        }

        /// <summary>
        /// With a Maximum of 100, ticks one to one hundred set values 0 to 99. Tick 101 sets 100
        /// and resets count to 0, so the bar climbs one step per second and then starts over at 0.
        /// </summary>
        void timer_Tick(object sender, EventArgs e)
        {
            int prev = count++;
            LogMessageToFile("Stored procedure in progress. Waiting");
            if (count < (progressBar1.Maximum + 1))
            {
                progressBar1.Value = Convert.ToDouble(prev);
            }
            else
            {
                count = 0;
                progressBar1.Value = Convert.ToDouble(prev);
            }
        }

        /// <summary>
        /// Fin runs on a worker thread when the command completes. The timer is a DispatcherTimer
        /// owned by the UI thread, and every control update goes through the dispatcher.
        /// A failure inside the procedure is shown instead of "Success".
        /// </summary>
        void Fin(IAsyncResult ar)
        {
            timer.Stop();
            // Delegates to the same method on the same instance compare equal, so this removes the
            // handler that ExecuteProc attached.
            timer.Tick -= new EventHandler(timer_Tick);
            string message = "Success";
            try
            {
                // EndExecuteNonQuery rethrows errors raised by the procedure, including a timeout,
                // so they become the message shown to the user. The affected row count is
                // discarded.
                cmd.EndExecuteNonQuery(ar);
            }
            catch (Exception e)
            {
                message = "Error : " + e.Message;
            }
            // BeginInvoke queues the block onto the application's UI dispatcher, because controls
            // can only be touched from that thread.
            System.Windows.Application.Current.Dispatcher.BeginInvoke(new ThreadStart(() =>
            {
                // Both assignments run inside one dispatcher callback, so the bar ends at Minimum
                // ready for the next call.
                progressBar1.Value = Convert.ToDouble(progressBar1.Maximum);
                btTestConnection.IsEnabled = true;
                btCreateStoredProc.IsEnabled = true;
                btUpdateConfig.IsEnabled = true;
                btResetDisplay.IsEnabled = true;
                btViewRestoreSP.IsEnabled = true;
                btViewDeleteSP.IsEnabled = true;
                btDelete.IsEnabled = true;
                btRestore.IsEnabled = true;
                btConnect.IsEnabled = true;
                progressBar1.Value = Convert.ToDouble(progressBar1.Minimum);
                // The shared command and connection are released before RefreshPolicies, which
                // opens its own connection.
                if (cmd != null)
                {
                    cmd.Dispose();
                    cmd = null;
                }
                if (conn2 != null)
                {
                    conn2.Close();
                    conn2 = null;
                }
                lbDeletedPolicies.Items.Clear();
                // Reloading the list shows the effect of the delete or restore before the result
                // box appears.
                RefreshPolicies();
                System.Windows.Forms.MessageBox.Show(message);
            }));
        }

        /// <summary>
        /// Each CreateSP call catches its own errors, so a failure on the delete procedure does not
        /// stop the restore one. Both are declared with the ProcStoreParameter name.
        /// </summary>
        private void btCreateStoredProc_Click(object sender, RoutedEventArgs e)
        {
            CreateSP(RecycleBinPellelix.Properties.Settings.Default.ProcStoreName.ToString(), RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameter.ToString(), "sp_deletepolicy.txt");
            CreateSP(RecycleBinPellelix.Properties.Settings.Default.ProcStoreNameRestore.ToString(), RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameter.ToString(), "sp_restorepolicy.txt");
        }

        /// <summary>
        /// Creates the procedure only when object_definition returns nothing for dbo.&lt;name&gt;.
        /// If the procedure exists, it is left unchanged. The body is read from an embedded
        /// resource named "RecycleBinPellelix." + file and wrapped in CREATE PROC … AS BEGIN … END,
        /// with one nvarchar(100) parameter.
        /// </summary>
        private void CreateSP(string ProcStore, string ProcStoreParam, string file)
        {
            try
            {
                string conString = ConnectionStringValue((bool)rbWindowsAuth.IsChecked, false);
                using (SqlConnection conn = new SqlConnection(conString))
                {
                    conn.Open();
                    LogMessageToFile("Connection to Pellelix DB (state): " + conn.State);
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // object_id yields NULL for an unknown name, so object_definition returns
                        // NULL. The query always returns exactly one row, and Convert.ToString
                        // turns the NULL into "".
                        cmd.CommandText = "SELECT SP=object_definition(object_id(@procName))";
                        cmd.Parameters.AddWithValue("@procName", "dbo." + ProcStore);
                        using (SqlDataReader dr = cmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                if (Convert.ToString(dr["SP"]) != "")
                                {
                                    MessageBox.Show("The stored procedure: " + ProcStore + " already exists");
                                    LogMessageToFile("The stored procedure: " + ProcStore + " already exists");
                                }
                                else
                                {
                                    // The reader has to be closed before cmd2 runs, because the
                                    // connection allows only one open reader at a time without
                                    // multiple active result sets.
                                    if (dr != null) dr.Close();
                                    LogMessageToFile("The stored procedure: " + ProcStore + " doesn't exists");
                                    LogMessageToFile("Creation of the stored procedure: " + ProcStore + " in progress...");
                                    using (SqlCommand cmd2 = new SqlCommand())
                                    {
                                        var assembly = System.Reflection.Assembly.GetExecutingAssembly();
                                        // If no resource has that name, GetManifestResourceStream
                                        // returns null and the StreamReader constructor throws,
                                        // which the outer catch reports.
                                        StreamReader text = new StreamReader(assembly.GetManifestResourceStream("RecycleBinPellelix." + file));
                                        // Example: ProcStore "DelPol" and parameter "PolicyID"
                                        // give "CREATE PROC [dbo].[DelPol] @PolicyID nvarchar(100)
                                        // AS BEGIN <resource text> END ". Only ']' in the
                                        // procedure name is escaped.
                                        cmd2.CommandText = "CREATE PROC [dbo].[" + ProcStore.Replace("]", "]]") + "] " + Convert.ToString("@") + ProcStoreParam + " nvarchar(100) AS BEGIN " + text.ReadToEnd().ToString() + " END ";
                                        cmd2.Connection = conn;
                                        cmd2.ExecuteNonQuery();
                                        MessageBox.Show("The stored procedure: " + ProcStore + " has been created");
                                        LogMessageToFile("Stored procedure: " + ProcStore + " has been created");
                                        if (dr != null) dr.Dispose();
                                        if (text != null) text.Close();
                                        if (cmd2 != null) cmd2.Dispose();
                                        if (cmd != null) cmd.Dispose();
                                        if (conn != null) conn.Close();
                                        LogMessageToFile("Connection to Pellelix DB (state): " + conn.State);
                                        // The return leaves the loop over the already-closed
                                        // reader. The enclosing using blocks still dispose the
                                        // command and connection on the way out.
                                        return;
                                    }
                                }
                            }
                            // Reached only when the procedure already exists. The reader, command
                            // and connection are then closed here.
                            if (dr != null) dr.Dispose();
                        }
                        if (cmd != null) cmd.Dispose();
                    }
                    if (conn != null) conn.Close();
                    LogMessageToFile("Connection to Pellelix DB (state): " + conn.State);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ProcStore + " - " + ex.Message, "Stored procedure creation - Error");
                LogMessageToFile("Stored procedure creation - Error - " + ProcStore + " - " + ex.Message);
            }
        }

        /// <summary>
        /// Shows what CreateSP would build for the delete procedure in three boxes: header,
        /// resource body and "END". The header adds a line break after the name and is built from
        /// the saved settings, not the text boxes.
        /// </summary>
        private void btViewDeleteSP_Click(object sender, RoutedEventArgs e)
        {
            if (tbViewSPPolicy != null) tbViewSPPolicy.Clear();
            if (tbSPEnd != null) tbSPEnd.Clear();
            if (tbSPStart != null) tbSPStart.Clear();
            tbSPEnd.Text = "END";
            tbSPStart.Text = "CREATE PROC [dbo].[" + RecycleBinPellelix.Properties.Settings.Default.ProcStoreName.ToString() + "] \n" + Convert.ToString("@") + RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameter.ToString() + " nvarchar(100) AS BEGIN ";
            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            StreamReader text = new StreamReader(assembly.GetManifestResourceStream("RecycleBinPellelix.sp_deletepolicy.txt"));
            this.tbViewSPPolicy.Text = text.ReadToEnd();
        }

        /// <summary>
        /// Same layout as the delete view, but with the restore procedure name and resource. It
        /// also uses the shared ProcStoreParameter name.
        /// </summary>
        private void btViewRestoreSP_Click(object sender, RoutedEventArgs e)
        {
            if (tbViewSPPolicy != null) tbViewSPPolicy.Clear();
            if (tbSPEnd != null) tbSPEnd.Clear();
            if (tbSPStart != null) tbSPStart.Clear();
            tbSPEnd.Text = "END";
            tbSPStart.Text = "CREATE PROC [dbo].[" + RecycleBinPellelix.Properties.Settings.Default.ProcStoreNameRestore.ToString() + "] \n" + Convert.ToString("@") + RecycleBinPellelix.Properties.Settings.Default.ProcStoreParameter.ToString() + " nvarchar(100) AS BEGIN ";
            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            StreamReader text = new StreamReader(assembly.GetManifestResourceStream("RecycleBinPellelix.sp_restorepolicy.txt"));
            this.tbViewSPPolicy.Text = text.ReadToEnd();
        }

        /// <summary>
        /// Empties the three procedure-preview boxes filled by the two view handlers.
        /// </summary>
        private void btResetDisplay_Click(object sender, RoutedEventArgs e)
        {
            if (tbViewSPPolicy != null) tbViewSPPolicy.Clear();
            if (tbSPEnd != null) tbSPEnd.Clear();
            if (tbSPStart != null) tbSPStart.Clear();
        }
    }

}
