/*
 * An ordered list of input parameters. Declare and RetrieveValues call each parameter in the order
 * it was added. GetUpdatedArguments passes the template through every CommandArgument parameter in
 * turn, each working on the previous result.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Pellelix.QuickIntegrationKit;

namespace Pellelix.QIK.CLI.Runtime
{
    public class InputParameterCollection : Collection<InputParameter>
    {
        public void Declare(IPellelixDesigner designer)
        {
            foreach (InputParameter parameter in Items)
                parameter.Declare(designer);
        }

        public void RetrieveValues(IPellelixRequest request)
        {
            foreach (InputParameter parameter in Items)
                parameter.RetrieveValue(request);
        }

        /// <summary>
        /// Builds a new filtered list on every read, so changes to that list do not affect the
        /// collection.
        /// </summary>
        public List<InputParameter> CommandArguments
        {
            get
            {
                List<InputParameter> parameters = new List<InputParameter>();
                foreach (InputParameter p in this)
                    if (p.Usage == InputParameterUsage.CommandArgument)
                        parameters.Add(p);
                return parameters;
            }
        }

        public List<InputParameter> EnvironmentVariables
        {
            get
            {
                List<InputParameter> parameters = new List<InputParameter>();
                foreach (InputParameter p in this)
                    if (p.Usage == InputParameterUsage.EnvironmentVariable)
                        parameters.Add(p);
                return parameters;
            }
        }

        /// <summary>
        /// Parameters marked as environment variables are never substituted here. Order matters: if
        /// A comes before B and A's value contains "$(B)", that text is replaced by B's value too.
        /// </summary>
        public string GetUpdatedArguments(string arguments, ArgumentsUsageMode mode)
        {
            string updated = arguments;
            foreach (InputParameter p in CommandArguments)
                updated = p.UpdateArguments(updated, mode);
            return updated;
        }

        /// <summary>
        /// A linear, case-sensitive search that returns the first parameter with that name, or null
        /// if none matches.
        /// </summary>
        public InputParameter Find(string name)
        {
            foreach (InputParameter p in this)
                if (p.Name.Equals(name))
                    return p;
            return null;
        }
    }
}
