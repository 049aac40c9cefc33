// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeFramework_VALRETIA
{
    public class View
    {
        public void Fit()
        {
        }
    }
}
