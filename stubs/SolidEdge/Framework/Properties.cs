// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System.Linq;

namespace SolidEdgeFramework_VALRETIA
{
    public class Properties : ItemCollection<Property>
    {
        public string Name { get; internal set; }

        public Property Item(string name)
        {
            Property property = Items.FirstOrDefault(p => p.Name == name);
            if (property == null)
            {
                property = new Property { Name = name };
                Items.Add(property);
            }
            return property;
        }
    }
}
