// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public class DimStyle
    {
        public bool PrimaryTrailingZeros { get; set; }
    }
}
