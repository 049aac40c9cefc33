// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System.Linq;

namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>
    /// A document's file properties, by set (such as SummaryInformation) and name.
    /// </summary>
    public class PropertySets : ItemCollection<Properties>
    {
        public Properties Item(string name)
        {
            Properties set = Items.FirstOrDefault(s => s.Name == name);
            if (set == null)
            {
                set = new Properties { Name = name };
                Items.Add(set);
            }
            return set;
        }
    }
}
