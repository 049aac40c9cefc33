// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System;
using System.Linq;

namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>
    /// The named attribute sets that Solid Edge keeps on an object.
    /// </summary>
    public class AttributeSets : ItemCollection<AttributeSet>
    {
        public AttributeSet Item(string name)
        {
            AttributeSet set = Items.FirstOrDefault(s => s.SetName == name);
            if (set == null)
            {
                throw new ArgumentException("No attribute set " + name);
            }
            return set;
        }

        public AttributeSet Add(string name)
        {
            AttributeSet set = new AttributeSet(name);
            Items.Add(set);
            return set;
        }

        public void Remove(string name)
        {
            Items.Remove(Item(name));
        }
    }
}
