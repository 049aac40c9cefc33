// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public enum DimStatusConstants
    {
        seDimStatusVariable = 0,
        seDimStatusOnEnd = 1,
        seDimStatusOverRun = 2,
        seDimStatusInvalid = 3,
        seDimStatusDetached = 4,
        seDimStatusOnEndDetached = 5
    }
}
