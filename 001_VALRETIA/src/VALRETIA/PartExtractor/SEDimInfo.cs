using System.Collections.Generic;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.PartExtractor
{
    /// <summary>
    /// What one dimension is: name, value (database units), type, driving or driven, status error
    /// and tolerance. A null dimension gives an empty info.
    /// </summary>
    public class SEDimInfo : SEDimToleranceInfo
    {
        public static bool ShowTrailingZeros { get; set; }

        /// <summary>
        /// statusTexts maps a status to its error text; an empty or missing text is no error.
        /// </summary>
        public SEDimInfo(Dimension dim, IDictionary<DimStatusConstants, string> statusTexts)
        {
            if (dim == null)
            {
                return;
            }
            Name = dim.Name;
            SystemName = dim.SystemName;
            Value = dim.Value;
            DimType = dim.DimensionType;
            IsDriving = dim.Constraint;
            string statusText;
            if (statusTexts != null && statusTexts.TryGetValue(dim.StatusOfDimension, out statusText) && statusText != "")
            {
                DimError = true;
                DimErrorMessage = statusText;
            }
            ReadTolerance(dim, IsAngular);
        }

        public string Name { get; set; } = "";
        public string SystemName { get; set; } = "";
        public double Value { get; private set; }
        public DimTypeConstants DimType { get; private set; }
        public bool IsDriving { get; private set; }
        public bool DimError { get; private set; }
        public string DimErrorMessage { get; private set; } = "";

        public bool IsAngular
        {
            get { return DimType == DimTypeConstants.igAngularDim; }
        }

        public override string ToString()
        {
            string format = ShowTrailingZeros ? "0.000000" : "0.######";
            string text = Name + " = " + Value.ToString(format, Inv);
            if (HasClass)
            {
                text += " " + ClassName;
            }
            if (HasTolerance)
            {
                string signed = "+" + format + ";-" + format;
                text += " " + UpperTolerance.ToString(signed, Inv) + "/" + LowerTolerance.ToString(signed, Inv);
            }
            return text;
        }
    }
}
