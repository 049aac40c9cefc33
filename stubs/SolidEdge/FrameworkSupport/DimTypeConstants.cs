// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public enum DimTypeConstants
    {
        igLinearDim = 0,
        igRadialDim = 1,
        igDiameterDim = 2,
        igAngularDim = 3
    }
}
