// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System;
using System.Collections.Generic;

namespace SolidEdgePart_VALRETIA
{
    /// <summary>
    /// A pattern of input features (holes) on a plane.
    /// </summary>
    public class UserDefinedPattern
    {
        internal readonly List<object> InputFeatures = new List<object>();

        public string Name { get; set; }
        public string SystemName { get; set; }
        public string DisplayName { get; set; }
        public object PatternPlane { get; set; }

        public void GetInputFeatures(ref Array features)
        {
            features = InputFeatures.ToArray();
        }
    }
}
