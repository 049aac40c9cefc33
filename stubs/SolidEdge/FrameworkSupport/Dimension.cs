// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    /// <summary>
    /// A dimension in database units (metres, radians); tolerance texts are in display units.
    /// </summary>
    public class Dimension
    {
        double DimValue;

        public string Name { get; set; }
        public string SystemName { get; set; }

        /// <summary>
        /// Only a driving dimension takes a value, as in Solid Edge.
        /// </summary>
        public double Value
        {
            get { return DimValue; }
            set
            {
                if (!Constraint)
                {
                    throw new InvalidOperationException("Dimension " + Name + " is driven");
                }
                DimValue = value;
            }
        }

        public bool Constraint { get; set; }
        public string Formula { get; set; } = "";
        public DimTypeConstants DimensionType { get; set; }
        public DimStatusConstants StatusOfDimension { get; set; }
        public DimDispTypeConstants DisplayType { get; set; }
        public string PrimaryUpperTolerance { get; set; } = "";
        public string PrimaryLowerTolerance { get; set; } = "";
        public string PrimaryToleranceSymbol { get; set; } = "";
        public string HoleClassString { get; set; } = "";
        public bool UseStandardLimitAndFitTolerance { get; set; }
        public DimStyle Style { get; } = new DimStyle();
        public string Comment { get; private set; } = "";
        public AttributeSets AttributeSets { get; } = new AttributeSets();

        public void SetComment(string comment)
        {
            Comment = comment;
        }

        internal void Load(double value)
        {
            DimValue = value;
        }
    }
}
