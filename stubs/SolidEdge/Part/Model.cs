// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System.Linq;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgePart_VALRETIA
{
    /// <summary>
    /// A model with its features in order: holes, user defined patterns and copied parts.
    /// </summary>
    public class Model
    {
        public ItemCollection<object> Features { get; } = new ItemCollection<object>();
        public AttributeSets AttributeSets { get; } = new AttributeSets();

        public ItemCollection<Hole> Holes
        {
            get { return Select<Hole>(); }
        }

        public ItemCollection<UserDefinedPattern> UserDefinedPatterns
        {
            get { return Select<UserDefinedPattern>(); }
        }

        ItemCollection<T> Select<T>()
        {
            ItemCollection<T> features = new ItemCollection<T>();
            features.Items.AddRange(Features.Items.OfType<T>());
            return features;
        }
    }
}
