// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgePart_VALRETIA
{
    public class Models : ItemCollection<Model>
    {
    }
}
