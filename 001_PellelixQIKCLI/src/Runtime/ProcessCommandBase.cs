/*
 * Runs an external program and captures its output. The constructor prepares a ProcessStartInfo
 * with no shell, a hidden window and redirected output and error. DoExecute then runs in a fixed
 * order: it copies the environment variable inputs and the "Working Directory" input onto that
 * start info, and it replaces the arguments with the runtime form. Next it runs the process to
 * exit while a ProcessResultInfo gathers its lines. Last, it hands that result to each
 * ProcessCommandPublisher among the outputs. The output properties read the same result object, so
 * they only hold data after execution.
 */
using System.Collections.Generic;
using System.Diagnostics;
using Pellelix.QuickIntegrationKit;
using Pellelix.QuickIntegrationKit.CLI;

namespace Pellelix.QIK.CLI.Runtime
{
    public abstract class ProcessCommandBase : CommandBase
    {
        #region Fields

        /// <summary>
        /// Shared by the constructor and every DoExecute step; settings written here persist across
        /// executions of the same instance.
        /// </summary>
        private ProcessStartInfo _startInfo;
        private ProcessResultInfo _resultInfo;  

        #endregion

        #region Constructors

        protected ProcessCommandBase(string fileName, string rawArguments)
            : base(rawArguments)
        {
            _startInfo = new ProcessStartInfo();
            _startInfo.FileName = fileName;
            // Placeholder only; StartProcess overwrites it with the runtime arguments before
            // starting.
            _startInfo.Arguments = rawArguments;

            // UseShellExecute must be false for stream redirection and for the
            // EnvironmentVariables changes to take effect.
            _startInfo.UseShellExecute = false;
            _startInfo.RedirectStandardOutput = true;
            _startInfo.RedirectStandardError = true;
            _startInfo.WindowStyle = ProcessWindowStyle.Hidden;

            _resultInfo = new ProcessResultInfo();
        }

        #endregion
        
        #region Pellelix Outputs

        [PellelixOutput("Command Line")]
        public string CommandLine
        {
            // For example, FileName C:\t.exe with published arguments "-v" yields "\"C:\t.exe\"
            // -v".
            get { return string.Format("\"{0}\" {1}", _startInfo.FileName, PublishedArguments); }
        }

        [PellelixOutput("Standard Output")]
        public string StandardOutput
        {
            get { return _resultInfo.StandardOutput; }
        }

        [PellelixOutput("Standard Error")]
        public string StandardError
        {
            get { return _resultInfo.StandardError; }
        }

        [PellelixOutput("Exit Code")]
        public int ExitCode
        {
            get { return _resultInfo.ExitCode; }
        }

        #endregion

        protected override void DoExecute(IPellelixResponse response)
        {
            UpdateEnvironmentVariables();
            UpdateWorkingDirectory();
            
            StartProcess();

            PublishResults(response);
        }

        #region Private Helper Methods

        private void StartProcess()
        {
            _startInfo.Arguments = RuntimeArguments;

            using (var process = new Process())
            {
                process.StartInfo = _startInfo;

                // The handlers append each received line to the result info's buffers.
                process.OutputDataReceived += _resultInfo.OutputDataReceiver;
                process.ErrorDataReceived += _resultInfo.ErrorDataReceiver;

                process.Start();

                // Both streams are read asynchronously so a full pipe on either one cannot block
                // the child process.
                process.BeginOutputReadLine();
                process.BeginErrorReadLine();

                // The parameterless WaitForExit also waits until the asynchronous readers have
                // reached end of stream, so the buffers are complete afterwards.
                process.WaitForExit();

                // The exit code is read before disposal, which releases the process handle.
                _resultInfo.ExitCode = process.ExitCode;
            }
        }

        private void UpdateWorkingDirectory()
        {
            var inputWorkingDirectory = _inputs.Find("Working Directory");
            // An empty working directory makes the child start in this process's current
            // directory.
            _startInfo.WorkingDirectory = 
                (inputWorkingDirectory == null) ? string.Empty : inputWorkingDirectory.RuntimeValue;
        }

        private void UpdateEnvironmentVariables()
        {
            // Assigning through the indexer replaces any inherited variable of the same name
            // instead of throwing.
            foreach (var variable in _inputs.EnvironmentVariables)
                _startInfo.EnvironmentVariables[variable.Name] = variable.RuntimeValue;
        }

        private void PublishResults(IPellelixResponse response)
        {
            // Every publisher receives the same result info.
            foreach (var publisher in Publishers)
                publisher.Publish(response, _resultInfo);
        }

        private IEnumerable<ProcessCommandPublisher> Publishers
        {
            get
            {
                foreach (var data in _outputs)
                    if (data is ProcessCommandPublisher)
                        yield return data as ProcessCommandPublisher;
            }
        }

        #endregion
    }
}
