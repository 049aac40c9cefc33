// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeFramework_VALRETIA
{
    public class AttributeSet : ItemCollection<Attribute>
    {
        internal AttributeSet(string name)
        {
            SetName = name;
        }

        public string SetName { get; }

        public Attribute Add(string name)
        {
            Attribute attribute = new Attribute { Name = name };
            Items.Add(attribute);
            return attribute;
        }
    }
}
