// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public class Dimensions : ItemCollection<Dimension>
    {
    }
}
