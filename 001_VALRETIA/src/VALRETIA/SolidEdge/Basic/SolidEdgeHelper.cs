using Microsoft.VisualBasic;
using VALRETIA.ToolsBase;
using SEApplication = SolidEdgeFramework_VALRETIA.Application;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>
    /// Finds a running Solid Edge or starts a new one.
    /// </summary>
    public static class SolidEdgeHelper
    {
        const string SEProgId = "SolidEdge.Application";

        /// <summary>
        /// Throws when no Solid Edge is running.
        /// </summary>
        public static SEApplication Connect()
        {
            return (SEApplication)Interaction.GetObject(Class: SEProgId);
        }

        public static SEApplication Start()
        {
            return (SEApplication)Interaction.CreateObject(SEProgId);
        }

        public static void ReleaseCOM(object comObject)
        {
            ToolBaseFunctions.ReleaseCOM(comObject);
        }
    }
}
