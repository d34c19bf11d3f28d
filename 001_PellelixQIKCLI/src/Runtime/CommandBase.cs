/*
 * Holds an argument template with its input parameters and published outputs. Design declares both
 * collections to the designer. Execute loads every input value from the request before calling
 * DoExecute, so RuntimeArguments and PublishedArguments only show request values once Execute has
 * started.
 */
using Pellelix.QuickIntegrationKit;

namespace Pellelix.QIK.CLI.Runtime
{
    public abstract class CommandBase : IPellelixObject
    {
        private string _arguments;
        protected InputParameterCollection _inputs;
        protected PublishedDataCollection _outputs;

        protected CommandBase(string arguments)
        {
            _inputs = new InputParameterCollection();
            _outputs = new PublishedDataCollection();
            _arguments = arguments;
        }

        public InputParameterOptions AddParameter(string name)
        {
            var parameter = new InputParameter(name);
            _inputs.Add(parameter);
            return new InputParameterOptions(parameter);
        }

        public void AddPublishedData(PublishedData publishedData)
        {
            _outputs.Add(publishedData);
        }

        public virtual void Design(IPellelixDesigner designer)
        {
            _inputs.Declare(designer);
            _outputs.Declare(designer);
        }

        /// <summary>
        /// RetrieveValues must run first. Without it, substitution would use the values left from
        /// an earlier request, or empty strings.
        /// </summary>
        public void Execute(IPellelixRequest request, IPellelixResponse response)
        {
            _inputs.RetrieveValues(request);
            DoExecute(response);
        }

        protected string RuntimeArguments
        {
            get { return GetArguments(ArgumentsUsageMode.Execution); }
        }

        protected string PublishedArguments
        {
            get { return GetArguments(ArgumentsUsageMode.PublishedData); }
        }

        protected virtual string GetArguments(ArgumentsUsageMode mode)
        {
            return _inputs.GetUpdatedArguments(_arguments, mode);
        }

        protected string[] GetCommands(ArgumentsUsageMode mode)
        {
            // string.Format turns a null result into an empty string, so Split never runs on null.
            var arguments = string.Format("{0}", GetArguments(mode));


            // Only CRLF separates commands. Text joined by a bare LF stays one command, and blank
            // lines are dropped.
            return arguments.Split(new[] {"\r\n"}, System.StringSplitOptions.RemoveEmptyEntries);
        }

        protected abstract void DoExecute(IPellelixResponse response);
    }
}
