// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgePart_VALRETIA
{
    public enum ModelingModeConstants
    {
        seModelingModeSynchronous = 1,
        seModelingModeOrdered = 2
    }
}
