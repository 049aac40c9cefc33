// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using SolidEdgeConstants_VALRETIA;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgeDraft_VALRETIA
{
    /// <summary>
    /// The surface texture symbols placed on a sheet.
    /// </summary>
    public class SurfaceTextureSymbols : ItemCollection<SurfaceTextureSymbol>
    {
        public SurfaceTextureSymbol Add(DimSurfTextureSymTypeConstants symbolType, string productionMethod, string samplingLength)
        {
            SurfaceTextureSymbol symbol = new SurfaceTextureSymbol
            {
                SymbolType = symbolType,
                ProductionMethod = productionMethod,
                SamplingLength = samplingLength
            };
            Items.Add(symbol);
            return symbol;
        }
    }
}
