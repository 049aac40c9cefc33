namespace VALRETIA.SETool_CamModeler
{
    /// <summary>
    /// The values that the CAM modeler's options take.
    /// </summary>
    public static class ToolOptionValues
    {
        /// <summary>
        /// In the order of ModelOptions.FileTypeExtensions, which a value indexes.
        /// </summary>
        public enum EFileType
        {
            par,
            x_t,
            jt,
            xgl,
            sat,
            model,
            catpart,
            igs,
            stp,
            stl,
            plmxml
        }

        public enum EFileSuffix
        {
            Auto,
            UserDefined,
            NoSuffix
        }

        public enum EDimSelectOption
        {
            UserDefined,
            SelectDimsWithClassAndTol
        }

        public enum ETypeOfCalculation
        {
            undefined,
            maxCalc,
            meanCalc,
            minCalc,
            noCalc
        }
    }
}
