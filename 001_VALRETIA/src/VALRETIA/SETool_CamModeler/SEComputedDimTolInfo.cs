/*
 * Pairs a dimension's tolerance reading with its CAM action and works out the value the CAM model
 * gives it. The constructor reads both from the part, then replays the calculation option stored
 * in the dimension's attribute, so the CAM value is ready at once. Later UpdateCamAction calls
 * recompute it for another option. SetHoleProperties marks hole dimensions, which IsCAMEnabled
 * lets through even when they are not driving.
 */
using System;
using VALRETIA.PartExtractor;
using Dim = SolidEdgeFrameworkSupport_VALRETIA.Dimension;

namespace VALRETIA.SETool_CamModeler
{
    /// <summary>
    /// One dimension of the part with its tolerance info and its CAM action.
    /// </summary>
    internal class SEComputedDimTolInfo
    {
        /// <summary>
        /// Set once from the generate mode; it lets driven dimensions count as CAM enabled.
        /// </summary>
        readonly bool ForcedDriving;

        internal SEComputedDimTolInfo(Dim dim, ModelOptions modelOptions)
        {
            DimInfo = new SEDimInfo(dim, modelOptions.DimStatusLocalTexts);
            DimCamAction = new CamDimAction(dim);
            HasFormula = dim != null && !string.IsNullOrEmpty(dim.Formula);
            // A part copy is moved to synchronous modelling, where its driven dimensions are made
            // driving before they are set.
            ForcedDriving = modelOptions.GenerateMode == CamModelGenerator.EModelGenerateMode.GenerateFromPartCopy;
            // With no stored option CalculationOption stays noCalc, so the CAM value starts as the
            // nominal value.
            UpdateCamAction(DimCamAction.CalculationOption, modelOptions);
        }

        internal SEDimInfo DimInfo { get; }
        internal CamDimAction DimCamAction { get; }
        internal bool HasFormula { get; }
        internal bool HasError { get; private set; }
        internal bool IsSelected { get; set; }
        internal string DisplayValues { get; private set; }

        internal string Name
        {
            get { return DimInfo.Name; }
            set { DimInfo.Name = value; }
        }

        internal string SystemName
        {
            get { return DimInfo.SystemName; }
            set { DimInfo.SystemName = value; }
        }

        internal bool HasCamAttribute
        {
            get { return DimCamAction.HasCamAttribute; }
        }

        internal bool IsCAMEnabled
        {
            get
            {
                // Any dimension, tolerance or hole error rules the dimension out, whatever its
                // driving state.
                return !HasError && !DimInfo.DimError && !DimInfo.TolError
                    && (DimInfo.IsDriving || DimCamAction.IsHoleDim || ForcedDriving);
            }
        }

        internal bool GetUsableForCAM(ToolOptionValues.EDimSelectOption selectOption)
        {
            if (selectOption == ToolOptionValues.EDimSelectOption.UserDefined)
            {
                // Under the user-defined option only dimensions that already carry the CAM
                // attribute set count.
                return IsCAMEnabled && HasCamAttribute;
            }
            return IsCAMEnabled && (DimInfo.HasTolerance || DimInfo.HasClass);
        }

        /// <summary>
        /// The CAM value is the upper limit of the tolerance zone for maxCalc, its middle for
        /// meanCalc and its lower limit for minCalc, rounded in mm or degrees; any other option
        /// keeps the nominal value.
        /// </summary>
        internal void UpdateCamAction(ToolOptionValues.ETypeOfCalculation calcType, ModelOptions modelOptions)
        {
            DimCamAction.CalculationOption = calcType;
            double nominal = DimCamAction.DimNominalValue;
            // The tolerances are added as SEDimInfo holds them, in metres or radians only when
            // ProcessUnitTolerances was set before it was built. Example: 0.05 m with
            // +0.01234/-0.00567 mm gives 0.05001234 and 0.04999433.
            double upper = nominal + DimInfo.UpperTolerance;
            double lower = nominal + DimInfo.LowerTolerance;
            switch (calcType)
            {
                case ToolOptionValues.ETypeOfCalculation.maxCalc:
                    DimCamAction.CalculatedValue = Round(upper, modelOptions);
                    break;
                case ToolOptionValues.ETypeOfCalculation.meanCalc:
                    // Mean example: 0.050003335 m is 50.003335 mm, rounded to four decimals as
                    // 50.0033, so 0.0500033.
                    DimCamAction.CalculatedValue = Round((upper + lower) / 2, modelOptions);
                    break;
                case ToolOptionValues.ETypeOfCalculation.minCalc:
                    DimCamAction.CalculatedValue = Round(lower, modelOptions);
                    break;
                default:
                    // undefined and noCalc land here, unrounded.
                    DimCamAction.CalculatedValue = nominal;
                    break;
            }
        }

        internal void UpdateDisplayValues(ToolPrivateOptions privateOptions, bool isCAMModel)
        {
            // Both values are in database units, formatted with the current culture.
            DisplayValues = string.Format("{0} -> {1}", DimCamAction.DimNominalValue, DimCamAction.CalculatedValue);
        }

        internal void SetHoleProperties(Dim dim, ModelOptions modelOptions, bool isHole, bool isUserPattern, string holeName, string errorMessage)
        {
            DimCamAction.IsHoleDim = isHole;
            DimCamAction.IsHoleUserPattern = isUserPattern;
            DimCamAction.HoleFeatureName = holeName;
            // A null or empty message clears the error again.
            HasError = !string.IsNullOrEmpty(errorMessage);
        }

        double Round(double value, ModelOptions modelOptions)
        {
            if (DimInfo.IsAngular)
            {
                double toDegrees = 180 / Math.PI;
                // Rounds in degrees and converts back; a midpoint goes away from zero, so 45.125
                // to two decimals becomes 45.13 rather than banker's 45.12.
                return Math.Round(value * toDegrees, modelOptions.RoundAngToDecimals, MidpointRounding.AwayFromZero) / toDegrees;
            }
            // Linear values are rounded in millimetres, then returned in metres.
            return Math.Round(value * 1000, modelOptions.RoundLinToDecimals, MidpointRounding.AwayFromZero) / 1000;
        }
    }
}
