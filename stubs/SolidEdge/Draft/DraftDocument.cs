// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeDraft_VALRETIA
{
    public class DraftDocument
    {
        public Sheet ActiveSheet { get; } = new Sheet();
    }
}
