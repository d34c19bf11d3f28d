/*
 * Publishes "True" or "False" depending on whether Pattern matches anywhere in the chosen output
 * stream of the finished process.
 */
using System.Text.RegularExpressions;
using Pellelix.QuickIntegrationKit;
using Pellelix.QuickIntegrationKit.CLI;

namespace Pellelix.QIK.CLI.Runtime
{
    public class MatchPattern : ProcessCommandPublisher
    {
        private readonly string _pattern;
        private readonly string _valueMember;

        public MatchPattern(string id, string displayName, string description, string valueMember, string pattern)
            : base(id, displayName, description)
        {
            _valueMember = valueMember;
            _pattern = pattern;
        }

        public string Pattern
        {
            get { return _pattern; }
        }

        public string ValueMember
        {
            get { return _valueMember; }
        }

        public override void Publish(IPellelixResponse response, ProcessResultInfo result)
        {
            // No Multiline option is used here, unlike ExtractGroup. So ^ and $ anchor to the
            // start and end of the whole text, not to each line.
            response.Publish(DisplayName, Regex.Match(GetValue(result), Pattern).Success.ToString());
        }

        private string GetValue(ProcessResultInfo result)
        {
            // Any ValueMember other than exactly "StandardOutput" reads StandardError.
            return _valueMember.Equals("StandardOutput") ? result.StandardOutput : result.StandardError;
        }
    }
}
