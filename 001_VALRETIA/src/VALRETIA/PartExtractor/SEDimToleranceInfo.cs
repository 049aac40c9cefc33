using System.Globalization;
using System.IO;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.PartExtractor
{
    /// <summary>
    /// The tolerance zone of one dimension: from its upper and lower tolerance texts (display
    /// units, mm or degrees) or from its fit class looked up by nominal size in the SEClassesFile
    /// table. Deviations are in display units unless ProcessUnitTolerances turns them into the
    /// value's units (metres, radians).
    /// </summary>
    public class SEDimToleranceInfo
    {
        protected static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        /// <summary>
        /// Lines of class, nominal size over and up to (mm), upper and lower deviation (µm);
        /// "#" starts a comment.
        /// </summary>
        public static string SEClassesFile { get; set; } = "";

        public static bool ProcessUnitTolerances { get; set; }

        public bool HasTolerance { get; private set; }
        public bool HasClass { get; private set; }
        public string ClassName { get; private set; } = "";
        public double UpperTolerance { get; private set; }
        public double LowerTolerance { get; private set; }
        public bool TolError { get; private set; }
        public string TolErrorMessage { get; private set; } = "";

        protected void ReadTolerance(Dimension dim, bool isAngular)
        {
            double upper = 0;
            double lower = 0;
            if (dim.DisplayType == DimDispTypeConstants.igDimDisplayTypeTolerance)
            {
                HasTolerance = true;
                if (!double.TryParse(dim.PrimaryUpperTolerance, NumberStyles.Float, Inv, out upper)
                    || !double.TryParse(dim.PrimaryLowerTolerance, NumberStyles.Float, Inv, out lower))
                {
                    SetError(string.Format("Tolerance '{0}' / '{1}' is not a number", dim.PrimaryUpperTolerance, dim.PrimaryLowerTolerance));
                    return;
                }
            }
            else if (dim.DisplayType == DimDispTypeConstants.igDimDisplayTypeClass)
            {
                HasClass = true;
                ClassName = dim.HoleClassString;
                if (!FindClass(ClassName, System.Math.Abs(dim.Value) * 1000, out upper, out lower))
                {
                    SetError(string.Format("Fit class '{0}' for {1} mm not found in '{2}'", ClassName, dim.Value * 1000, SEClassesFile));
                    return;
                }
            }
            double toValueUnits = !ProcessUnitTolerances ? 1 : isAngular ? System.Math.PI / 180 : 0.001;
            UpperTolerance = upper * toValueUnits;
            LowerTolerance = lower * toValueUnits;
        }

        void SetError(string message)
        {
            TolError = true;
            TolErrorMessage = message;
        }

        /// <summary>
        /// A size matches the range above its lower bound up to and including its upper bound.
        /// </summary>
        static bool FindClass(string className, double sizeMm, out double upper, out double lower)
        {
            upper = 0;
            lower = 0;
            if (string.IsNullOrEmpty(className) || !File.Exists(SEClassesFile))
            {
                return false;
            }
            foreach (string line in File.ReadAllLines(SEClassesFile))
            {
                string[] fields = line.Split(new[] { ' ', '\t', ';' }, System.StringSplitOptions.RemoveEmptyEntries);
                if (fields.Length == 5 && fields[0] == className
                    && sizeMm > double.Parse(fields[1], Inv) && sizeMm <= double.Parse(fields[2], Inv))
                {
                    upper = double.Parse(fields[3], Inv) / 1000;
                    lower = double.Parse(fields[4], Inv) / 1000;
                    return true;
                }
            }
            return false;
        }
    }
}
