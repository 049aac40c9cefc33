// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System.Collections;
using System.Collections.Generic;

namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>
    /// A 1-based collection, as Solid Edge's collections are.
    /// </summary>
    public class ItemCollection<T> : IEnumerable
    {
        internal readonly List<T> Items = new List<T>();

        public int Count { get { return Items.Count; } }

        public T Item(int index)
        {
            return Items[index - 1];
        }

        public IEnumerator GetEnumerator()
        {
            return Items.GetEnumerator();
        }
    }
}
