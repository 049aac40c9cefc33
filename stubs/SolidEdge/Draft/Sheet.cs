// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgeDraft_VALRETIA
{
    public class Sheet
    {
        public AttributeSets AttributeSets { get; } = new AttributeSets();
        public SurfaceTextureSymbols SurfaceTextureSymbols { get; } = new SurfaceTextureSymbols();
    }
}
