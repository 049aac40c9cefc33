namespace VALRETIA.SETool_CamModeler
{
    /// <summary>
    /// The CAM modeler's options of one user, handed to the dimensions for their display values.
    /// </summary>
    public class ToolPrivateOptions
    {
    }
}
