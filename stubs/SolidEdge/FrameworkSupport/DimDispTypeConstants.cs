// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public enum DimDispTypeConstants
    {
        igDimDisplayTypeNominal = 0,
        igDimDisplayTypeTolerance = 1,
        igDimDisplayTypeClass = 2
    }
}
