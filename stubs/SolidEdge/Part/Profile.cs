// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdgePart_VALRETIA
{
    public class Profile
    {
        public string Name { get; set; }
        public object Plane { get; set; }
        public object Dimensions { get; } = new Dimensions();
    }
}
