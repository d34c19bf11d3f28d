/*
 * A fluent wrapper around one InputParameter that is already in a command's collection. Each
 * method sets one property on that instance and returns the wrapper, so calls can be chained.
 * Later calls overwrite earlier ones for the same property. For example,
 * AsCommandArgument().AsEnvironmentVariable() leaves the parameter out of argument substitution.
 */
using System.Collections.Generic;
using Pellelix.QuickIntegrationKit;

namespace Pellelix.QIK.CLI.Runtime
{
    public class InputParameterOptions
    {
        private readonly InputParameter _inputParameter;

        public InputParameterOptions(InputParameter inputParameter)
        {
            _inputParameter = inputParameter;
        }

        public InputParameterOptions AsCommandArgument()
        {
            _inputParameter.Usage = InputParameterUsage.CommandArgument;
            return this;
        }

        public InputParameterOptions AsEnvironmentVariable()
        {
            _inputParameter.Usage = InputParameterUsage.EnvironmentVariable;
            return this;
        }

        public InputParameterOptions WithBooleanBrowser()
        {
            _inputParameter.BrowserStyle = BrowserStyle.Boolean;
            return this;
        }

        public InputParameterOptions WithDateTimeBrowser()
        {
            _inputParameter.BrowserStyle = BrowserStyle.DateTime;
            return this;
        }

        public InputParameterOptions WithComputerBrowser()
        {
            _inputParameter.BrowserStyle = BrowserStyle.Computer;
            return this;
        }


        public InputParameterOptions WithFileBrowser()
        {
            _inputParameter.BrowserStyle = BrowserStyle.File;
            return this;
        }

        public InputParameterOptions WithFolderBrowser()
        {
            _inputParameter.BrowserStyle = BrowserStyle.Folder;
            return this;
        }

        /// <summary>
        /// The option sequence is stored by reference. A later call to another With*Browser changes
        /// the style but keeps these options.
        /// </summary>
        public InputParameterOptions WithListBrowser(IEnumerable<string> options)
        {
            _inputParameter.BrowserStyle = BrowserStyle.List;
            _inputParameter.Options = options;
            return this;
        }

        public InputParameterOptions WithDefaultValue(string value)
        {
            _inputParameter.DefaultValue = value;
            return this;
        }

        /// <summary>
        /// This flag affects both the password setting on the designer input and the "*****" mask
        /// in PublishedValue.
        /// </summary>
        public InputParameterOptions PasswordProtect()
        {
            _inputParameter.PasswordProtected = true;
            return this;
        }
    }
}
