using System.Runtime.InteropServices;

namespace VALRETIA.ToolsBase
{
    public static class ToolBaseFunctions
    {
        /// <summary>
        /// Releases a COM object; null and objects that are not COM objects are left alone.
        /// </summary>
        public static void ReleaseCOM(object comObject)
        {
            if (comObject != null && Marshal.IsComObject(comObject))
            {
                Marshal.ReleaseComObject(comObject);
            }
        }
    }
}
