// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgePart_VALRETIA
{
    public class CopiedPart
    {
        public string Name { get; set; }
        public ModelingModeConstants ModelingModeType { get; set; }
    }
}
