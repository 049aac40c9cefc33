/*
 * Holds the CAM modeler's default settings: which dimensions to select, how to compute their CAM
 * values, where and in which file type to write the model, and how many decimals to round to.
 */
namespace VALRETIA.SETool_CamModeler
{
    /// <summary>
    /// The CAM modeler's global options, which seed each ModelOptions.
    /// </summary>
    public class ToolGlobalOptions1
    {
        public ToolOptionValues.EDimSelectOption DimToleranceSelectOption { get; set; } = ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol;
        /// <summary>
        /// meanCalc takes the middle of the tolerance zone.
        /// </summary>
        public ToolOptionValues.ETypeOfCalculation DefaultCalculationType { get; set; } = ToolOptionValues.ETypeOfCalculation.meanCalc;
        public string OutFilePath { get; set; }
        public bool UserDefinedPath { get; set; }
        public ToolOptionValues.EFileType OutFileType { get; set; } = ToolOptionValues.EFileType.par;
        public bool ProcessSynchDimensions { get; set; }
        public int RoundLinearToDecimals { get; set; } = 4;
        public int RoundAngularToDecimals { get; set; } = 2;
    }
}
