/*
 * Collection of published data items that declares each item to a designer in insertion order.
 */
using Pellelix.QuickIntegrationKit;
using System.Collections.ObjectModel;

namespace Pellelix.QIK.CLI.Runtime
{
    public class PublishedDataCollection : Collection<PublishedData>
    {
        #region IDesignable

        public void Declare(IPellelixDesigner designer)
        {
            foreach (var item in this) item.Declare(designer);
        } 

        #endregion
    }
}
