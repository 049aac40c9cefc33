// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using SolidEdgeConstants_VALRETIA;

namespace SolidEdgeDraft_VALRETIA
{
    public class SurfaceTextureSymbol
    {
        public DimSurfTextureSymTypeConstants SymbolType { get; set; }
        public string ProductionMethod { get; set; }
        public string SamplingLength { get; set; }
    }
}
