namespace VALRETIA.ToolsBase
{
    /// <summary>
    /// Options of a tool that are copied and stored as XML.
    /// </summary>
    public interface IToolOptions<T>
    {
        bool IsGlobal { get; }

        T ShallowCopy();

        string ToXML();

        T FromXML(string serialString);
    }
}
