// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>
    /// What Solid Edge calls on an add-in: when it loads it, when it unloads it and when one of
    /// the add-in's commands is chosen.
    /// </summary>
    public interface ISolidEdgeAddIn
    {
        void OnConnection(object application);

        void OnDisconnection();

        void OnCommand(int commandId);
    }
}
