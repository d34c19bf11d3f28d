/*
 * Holds one parameter's design settings and its value for the current request. Declare turns the
 * settings into a designer input, RetrieveValue loads the request value, and UpdateArguments
 * writes that value into the $(Name) tokens of a template.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Pellelix.QuickIntegrationKit;

namespace Pellelix.QIK.CLI.Runtime
{
    public class InputParameter
    {
        private readonly string _name;
        private BrowserStyle _browser;
        /// <summary>
        /// Defaults start as empty strings, so substitution before any RetrieveValue inserts
        /// nothing rather than failing.
        /// </summary>
        private string _defaultValue = String.Empty;
        private IEnumerable<string> _options = new string[0];
        private bool _passwordProtect;
        private InputParameterUsage _usage;
        private string _value = String.Empty;

        public InputParameter(string name)
        {
            _name = name;
        }

        public string Name
        {
            get { return _name; }
        }

        public string DefaultValue
        {
            get { return _defaultValue; }
            set { _defaultValue = value; }
        }

        public IEnumerable<string> Options
        {
            get { return _options; }
            set { _options = value; }
        }

        public BrowserStyle BrowserStyle
        {
            get { return _browser; }
            set { _browser = value; }
        }

        public bool PasswordProtected
        {
            get { return _passwordProtect; }
            set { _passwordProtect = value; }
        }

        public InputParameterUsage Usage
        {
            get { return _usage; }
            set { _usage = value; }
        }

        public string RuntimeValue
        {
            get { return _value; }
        }

        public string PublishedValue
        {
            // The mask replaces the value only in published mode. Execution always uses the real
            // value.
            get { return _passwordProtect ? "*****" : _value; }
        }

        public void Declare(IPellelixDesigner designer)
        {
            IPellelixInput argument = designer.AddInput(_name)
                .WithDefaultValue(_defaultValue);

            if (_passwordProtect)
                argument.PasswordProtect();

            // Any browser style not listed in the cases adds no browser to the input.
            switch (_browser)
            {
                case BrowserStyle.Boolean:
                    argument.WithBooleanBrowser();
                    break;
                case BrowserStyle.Computer:
                    argument.WithComputerBrowser();
                    break;
                case BrowserStyle.DateTime:
                    argument.WithDateTimeBrowser();
                    break;
                case BrowserStyle.File:
                    argument.WithFileBrowser();
                    break;
                case BrowserStyle.Folder:
                    argument.WithFolderBrowser();
                    break;
                case BrowserStyle.List:
                    argument.WithListBrowser(_options);
                    break;
            }
        }

        public void RetrieveValue(IPellelixRequest request)
        {
            // Each call overwrites the value kept from the previous request.
            _value = request.Inputs[_name].AsString();
        }

        /// <summary>
        /// In execution mode, quoted tokens '$(Name)' are replaced first with a quote-escaped
        /// value; remaining bare $(Name) tokens then get the raw value. Published mode never
        /// escapes.
        /// </summary>
        public string UpdateArguments(string text, ArgumentsUsageMode mode)
        {
            bool execution = mode.Equals(ArgumentsUsageMode.Execution);
            string value = execution ? RuntimeValue : PublishedValue;
            if (execution)
            {
                string quoted = QuoteLiteral(value);
                // Regex.Escape makes names with spaces or parentheses match literally. The lambda
                // evaluator keeps a $ in the value from being read as a replacement pattern. For
                // example, with name "Site Name" and value "O'Neil", '$(Site Name)' becomes
                // 'O''Neil'.
                text = Regex.Replace(text, string.Format(@"'\$\({0}\)'", Regex.Escape(_name)), match => "'" + quoted + "'");
            }
            // This second pass reaches only tokens that are not in quotes, because the quoted ones
            // were already replaced. In published mode it handles every token.
            return Regex.Replace(text, string.Format(@"\$\({0}\)", Regex.Escape(_name)), match => value);
        }

        private static string QuoteLiteral(string value)
        {
            // Each straight or typographic single quote is doubled with itself. A null value
            // becomes an empty string.
            return Regex.Replace(value ?? String.Empty, "['\u2018\u2019\u201A\u201B]", match => match.Value + match.Value);
        }

        public override string ToString()
        {
            return string.Format("Name: {0}", _name);
        }
    }
}
