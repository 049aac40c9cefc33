// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgePart_VALRETIA
{
    public class Hole
    {
        public string Name { get; set; }
        public string SystemName { get; set; }
        public string DisplayName { get; set; }
        public ModelingModeConstants ModelingModeType { get; set; }
        public object Profile { get; set; }
        public object HoleData { get; set; }
    }
}
