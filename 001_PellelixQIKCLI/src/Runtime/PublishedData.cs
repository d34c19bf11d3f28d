/*
 * Base for command outputs, each carrying an id, a display name and a description. Declare
 * registers the output with the designer.
 */
using Pellelix.QuickIntegrationKit;

namespace Pellelix.QIK.CLI.Runtime
{
    public abstract class PublishedData
    {
        private readonly string _id;
        private readonly string _description;
        private readonly string _displayName;

        protected PublishedData(string id, string displayName, string description)
        {
            _id = id;
            _displayName = displayName;
            _description = description;
        }

        public void Declare(IPellelixDesigner designer)
        {
            // The output is keyed and shown by DisplayName. Id is not passed to the designer.
            designer.AddOutput(DisplayName).WithDescription(_description);
        }

        public string Id
        {
            get { return _id; }
        }

        public string Description
        {
            get { return _description; }
        }

        public string DisplayName
        {
            get { return _displayName; }
        }

        public override string ToString()
        {
            return DisplayName;
        }
    }
}
