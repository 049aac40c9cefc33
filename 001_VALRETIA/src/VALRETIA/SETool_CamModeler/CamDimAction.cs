using System;
using System.Globalization;
using VALRETIA.SolidEdge.Model;
using Dim = SolidEdgeFrameworkSupport_VALRETIA.Dimension;

namespace VALRETIA.SETool_CamModeler
{
    /// <summary>
    /// What the CAM model does with one dimension. Its attribute on the dimension keeps the
    /// calculation option and, once the dimension holds its CAM value, the nominal value, so that a
    /// CAM model read again knows its nominal values.
    /// </summary>
    internal class CamDimAction
    {
        internal const string ATTR_CALCULATION = "Calculation";
        internal const string ATTR_NOMINAL_VALUE = "NominalValue";
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        internal CamDimAction(Dim dim)
        {
            if (dim == null)
            {
                return;
            }
            DimName = dim.Name;
            DimNominalValue = dim.Value;
            DimensionHasNominalValue = true;
            SEAttributes atts = DimAttributes();
            HasCamAttribute = atts.GetAttributesCount(dim) > 0;
            int calc;
            if (int.TryParse(atts.GetAttributeByName(dim, ATTR_CALCULATION), out calc)
                && Enum.IsDefined(typeof(ToolOptionValues.ETypeOfCalculation), calc))
            {
                CalculationOption = (ToolOptionValues.ETypeOfCalculation)calc;
            }
            double nominal;
            if (double.TryParse(atts.GetAttributeByName(dim, ATTR_NOMINAL_VALUE), NumberStyles.Float, Inv, out nominal))
            {
                DimNominalValue = nominal;
                DimensionHasNominalValue = false;
            }
        }

        internal string DimName { get; private set; } = "";
        internal ToolOptionValues.ETypeOfCalculation CalculationOption { get; set; } = ToolOptionValues.ETypeOfCalculation.noCalc;
        internal double DimNominalValue { get; private set; }

        /// <summary>
        /// True while the dimension in the part holds its nominal value, false once it holds the
        /// CAM value.
        /// </summary>
        internal bool DimensionHasNominalValue { get; private set; }

        /// <summary>
        /// The CAM value in database units, rounded.
        /// </summary>
        internal double CalculatedValue { get; set; }

        internal double CalcRoundedValue
        {
            get { return CalculatedValue; }
        }

        internal bool IsHoleDim { get; set; }
        internal bool IsHoleUserPattern { get; set; }
        internal string HoleFeatureName { get; set; }
        internal bool HasCamAttribute { get; private set; }

        internal bool DoCalculation
        {
            get
            {
                return CalculationOption == ToolOptionValues.ETypeOfCalculation.maxCalc
                    || CalculationOption == ToolOptionValues.ETypeOfCalculation.meanCalc
                    || CalculationOption == ToolOptionValues.ETypeOfCalculation.minCalc;
            }
        }

        /// <summary>
        /// hasNominalValue tells whether the dimension holds its nominal value; if not, the
        /// nominal value is kept in the attribute.
        /// </summary>
        internal void WriteDimensionAttribute(Dim dim, bool hasNominalValue)
        {
            SEAttributes atts = DimAttributes();
            atts.DeleteAttributeSetByName(dim, atts.AttributeListName);
            atts.SetAttributeByName(dim, ATTR_CALCULATION, ((int)CalculationOption).ToString(Inv));
            if (!hasNominalValue)
            {
                atts.SetAttributeByName(dim, ATTR_NOMINAL_VALUE, DimNominalValue.ToString("R", Inv));
            }
            DimensionHasNominalValue = hasNominalValue;
            HasCamAttribute = true;
        }

        internal void ClearDimensionAttribute(Dim dim, bool hasNominalValue)
        {
            SEAttributes atts = DimAttributes();
            atts.DeleteAttributeSetByName(dim, atts.AttributeListName);
            DimensionHasNominalValue = hasNominalValue;
            HasCamAttribute = false;
        }

        static SEAttributes DimAttributes()
        {
            return new SEAttributes { AttributeListName = "PBUCAMAction" };
        }
    }
}
