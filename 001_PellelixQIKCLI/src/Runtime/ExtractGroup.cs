/*
 * Runs Pattern in multiline mode over either StandardOutput or StandardError. For each match it
 * joins the captured groups into one value. A single value is published with Publish, and any
 * other count, zero included, with PublishRange.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Pellelix.QuickIntegrationKit;
using Pellelix.QuickIntegrationKit.CLI;

namespace Pellelix.QIK.CLI.Runtime
{
    public class ExtractGroup : ProcessCommandPublisher
    {
        private readonly string _pattern;
        private readonly string _valueMember;

        public ExtractGroup(string id, string displayName, string description, string valueMember, string pattern) : base(id, displayName, description)
        {
            _pattern = pattern;
            _valueMember = valueMember;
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
            PublishValues(response, ExtractValues(result));
        }

        private IEnumerable<string> ExtractValues(ProcessResultInfo result)
        {
            foreach (Match match in Regex.Matches(GetValue(result), Pattern, RegexOptions.Multiline))
            {
                StringBuilder builder = new StringBuilder();
                // Group 0, the whole match, is skipped. Pattern "(\w+)=(\d+)" on "a=1\nb=2" yields
                // "a1" and "b2". A pattern with no groups yields an empty string for each match.
                for (var i = 1; i < match.Groups.Count; i++)
                    builder.Append(match.Groups[i].Value);
                yield return builder.ToString();
            }
        }

        private void PublishValues(IPellelixResponse response, IEnumerable<string> values)
        {
            // Count() walks the lazy sequence once, and First() or PublishRange walks it again, so
            // the regex runs twice.
            if (values.Count() == 1)
                response.Publish(DisplayName, values.First());
            else
                response.PublishRange(DisplayName, values);
        }

        private string GetValue(ProcessResultInfo result)
        {
            // Only the exact, case-sensitive string "StandardOutput" selects standard output. Any
            // other ValueMember reads StandardError.
            return _valueMember.Equals("StandardOutput") ? result.StandardOutput : result.StandardError;
        }
    }
}
