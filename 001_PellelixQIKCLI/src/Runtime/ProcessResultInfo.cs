/*
 * Collects a child process's redirected output and error text through two event handlers that
 * ProcessCommandBase subscribes. The handlers append each non-empty line with a trailing newline.
 * The exit code is stored separately once the process ends.
 */
using System.Text;

namespace Pellelix.QIK.CLI.Runtime
{
    public class ProcessResultInfo
    {
        #region Fields

        private int _exitCode;

        #endregion

        #region Properties

        public string StandardOutput { get { return _standardOutput.ToString(); } }
        public string StandardError { get { return _standardError.ToString(); } }
        public int ExitCode { get { return _exitCode; } set { _exitCode = value; } }

        #endregion

        #region Events

        internal void OutputDataReceiver(object sender, System.Diagnostics.DataReceivedEventArgs e)
        {
            // Null data marks end of stream. Empty lines are dropped as well, so blank lines from
            // the process do not appear in the text.
            if (!string.IsNullOrEmpty(e.Data))
                _standardOutput.AppendLine(e.Data);
        }

        internal void ErrorDataReceiver(object sender, System.Diagnostics.DataReceivedEventArgs e)
        {
            if (!string.IsNullOrEmpty(e.Data))
                _standardError.AppendLine(e.Data);
        } 

        #endregion

        #region Memebers 

        /// <summary>
        /// The buffers start empty, so the properties return "" before any output arrives.
        /// </summary>
        private StringBuilder _standardOutput = new StringBuilder();        
        private StringBuilder _standardError = new StringBuilder();

        #endregion

    }
}
