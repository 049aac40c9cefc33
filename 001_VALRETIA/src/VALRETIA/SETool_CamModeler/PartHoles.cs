/*
 * Finds the sketch dimensions that define hole diameters in a part, adds them to a DimDictionay or
 * marks existing entries, and later writes a CAM value or nominal diameter back into the matching
 * hole feature. AddHoleDimensions walks the first model's holes and user-defined patterns. Plain
 * holes use their own profile, while patterns use a profile from the document's profile sets that
 * lies on the pattern plane; both are handed to AddHoleDimsToDict, which compares each dimension
 * with the hole diameter. The hole or pattern display name is stored on each entry, and
 * SetHoleDimension later uses that name to find the feature again. A diameter that cannot be read
 * becomes 0.0, and that zero sends the dimensions into the error-marking branches.
 */
using System;

using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;

using VALRETIA.SolidEdge.Basic;
using VALRETIA.ToolsBase;
using VALRETIA.Framework.Math;

using VALRETIA.PartExtractor;



namespace VALRETIA.SETool_CamModeler
{
    class PartHoles
    {
        private static log4net.ILog logger = log4net.LogManager.GetLogger(
                                System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Returns how many entries were added or newly claimed as hole dimensions. Only the first
        /// model of the part is examined, and a part with no models returns 0.
        /// </summary>
        internal static int AddHoleDimensions(DimDictionay dimDictionay, PartDocument partDoc, ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
        {
            // Assigns the same logger that the static field initializer already created.
            logger = log4net.LogManager.GetLogger(
                        System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            int dimCount = 0;

            Models models = partDoc.Models;
            Model model;

            if (models.Count > 0)
            {

                // Models is 1-based, so Item(1) is the first model.
                model = models.Item(1);

                if (model.Holes != null && model.Holes.Count > 0)
                {

                    foreach (Hole hole in model.Holes)
                    {
                        dimCount = dimCount + AddSimpleHoleDimensions(dimDictionay, hole, defaultCalculationType, modelOptions);
                    }
                }

                if (model.UserDefinedPatterns != null && model.UserDefinedPatterns.Count > 0)
                {

                    // Each hole and each pattern is handled in its own AddHoleDimsToDict call, so
                    // the class-or-tolerance tracking there starts fresh for every feature.
                    foreach (UserDefinedPattern udPattern in model.UserDefinedPatterns)
                    {
                        dimCount = dimCount + AddHoleUserPatternDimensions(dimDictionay, partDoc, udPattern, defaultCalculationType, modelOptions);
                    }
                }


            }

            return dimCount;
        }

        /// <summary>
        /// Picks the pattern writer or the plain-hole writer from the action's flag. toCAM writes
        /// CalcRoundedValue, and otherwise DimNominalValue is written. Returns false when the part
        /// has no model or when the feature or its HoleData is not found.
        /// </summary>
        internal static bool SetHoleDimension(CamDimAction action, PartDocument partDoc, bool toCAM)
        {

            SolidEdgePart_VALRETIA.Models models = partDoc.Models;
            SolidEdgePart_VALRETIA.Model model;

            if (models.Count > 0)
            {
                model = models.Item(1);

                if (action.IsHoleUserPattern)
                {
                    return SetUserPatternHoleDimension(action, model, toCAM);
                }
                else
                {
                    return SetSimpleHoleDimension(action, model, toCAM);
                }

            }
            return false;
        }

        /// <summary>
        /// Returns 0.0 for a null hole, for a failed HoleData read, which is logged, and when
        /// HoleData is not a HoleData object; callers treat 0.0 as an unknown diameter.
        /// </summary>
        private static double GetSimpleHoleDiameter(Hole hole)
        {
            if (hole == null)
                return 0.0;

            HoleData holeData = null;
            try
            {
                holeData = hole.HoleData as HoleData;
            }
            catch (Exception)
            {
                logger.ErrorFormat("Error getting Hole Data: {0}", hole.Name);
            }

            if (holeData != null)
            {
                return holeData.HoleDiameter;
            }

            return 0.0;
        }

        /// <summary>
        /// Only the diameter of the pattern's first input feature is read, so a pattern whose first
        /// input is not a Hole yields 0.0. GetInputFeatures fills the empty array passed by
        /// reference; the call is outside the try, so its exceptions go to the caller.
        /// </summary>
        private static double GetUserPattenHoleDiameter(UserDefinedPattern userPattern)
        {
            if (userPattern == null)
                return 0.0;

            Array arrayFeatures = Array.CreateInstance(typeof(object), 0);
            Hole firstHole = null;
            HoleData holeData = null;

            userPattern.GetInputFeatures(ref arrayFeatures);

            if (arrayFeatures.Length > 0)
            {
                firstHole = arrayFeatures.GetValue(0) as Hole;

                if (firstHole != null)
                {
                    try
                    {
                        holeData = firstHole.HoleData as HoleData;
                    }
                    catch (Exception)
                    {
                        logger.ErrorFormat("Error getting Hole Data: {0}", firstHole.Name);
                    }
                }

                if (holeData != null)
                {
                    return holeData.HoleDiameter;
                }

            }
            return 0.0;
        }

        /// <summary>
        /// Compares DisplayName with the stored name without stopping at a match, so when several
        /// holes share a name, the HoleData of the last one is written.
        /// </summary>
        private static bool SetSimpleHoleDimension(CamDimAction action, Model model, bool toCAM)
        {
            HoleData holeData = null;

            if (model.Holes != null && model.Holes.Count > 0)
            {
                foreach (Hole hole in model.Holes)
                {
                    if (hole.DisplayName == action.HoleFeatureName)
                    {
                        holeData = hole.HoleData as HoleData;
                    }
                }

                if (holeData != null)
                {

                    if (toCAM)
                    {
                        holeData.HoleDiameter = action.CalcRoundedValue;
                    }
                    else
                    {
                        holeData.HoleDiameter = action.DimNominalValue;
                    }
                    return true;
                }
                return false;
            }
            return false;
        }


        /// <summary>
        /// Only the first pattern with a matching display name is used, and the value is written
        /// into the HoleData of its first input hole, the same hole whose diameter was read when
        /// the dimensions were collected.
        /// </summary>
        private static bool SetUserPatternHoleDimension(CamDimAction action, Model model, bool toCAM)
        {
            UserDefinedPattern userPattern = null;
            Array firstFeatures = System.Array.CreateInstance(typeof(object), 0);
            Hole firstHole = null;
            HoleData holeData = null;

            if (model.UserDefinedPatterns != null && model.UserDefinedPatterns.Count > 0)
            {
                foreach (UserDefinedPattern udp in model.UserDefinedPatterns)
                {

                    // HoleFeatureName holds the display name that AddHoleDimensions passed.
                    if (udp.DisplayName == action.HoleFeatureName)
                    {
                        userPattern = udp;
                        break;
                    }
                }
            }

            if (userPattern != null)
            {
                userPattern.GetInputFeatures(ref firstFeatures);

                if (firstFeatures.Length > 0)
                {
                    firstHole = firstFeatures.GetValue(0) as Hole;

                    if (firstHole != null)
                    {
                        holeData = firstHole.HoleData as HoleData;
                    }

                    if (holeData != null)
                    {
                        if (toCAM)
                        {
                            holeData.HoleDiameter = action.CalcRoundedValue;
                        }
                        else
                        {
                            holeData.HoleDiameter = action.DimNominalValue;
                        }

                        return true;
                    }
                }

            }

            return false;
        }

        /// <summary>
        /// Only ordered-mode holes are processed; holes in any other modeling mode contribute 0,
        /// although their diameter is still read first. The hole's own profile dimensions are
        /// passed with the pattern flag set to false.
        /// </summary>
        private static int AddSimpleHoleDimensions(DimDictionay dimDictionay, Hole hole, ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
        {
            SolidEdgePart_VALRETIA.Profile spmProfil;

            int dimCount = 0;
            double holeDiameter = GetSimpleHoleDiameter(hole);

            if (hole.ModelingModeType == ModelingModeConstants.seModelingModeOrdered)
            {

                spmProfil = hole.Profile as SolidEdgePart_VALRETIA.Profile;

                if (spmProfil != null && spmProfil.Dimensions != null)
                {
                    Dimensions dims = spmProfil.Dimensions as Dimensions;

                    dimCount = AddHoleDimsToDict(dimDictionay, dims, hole.DisplayName, holeDiameter, false, defaultCalculationType, modelOptions);
                }

            }

            return dimCount;
        }

        /// <summary>
        /// The sketch is found by plane: the profile sets are scanned in order, and the scan stops
        /// after the first set in which a profile on the pattern plane has at least one dimension.
        /// </summary>
        private static int AddHoleUserPatternDimensions(DimDictionay dimDictionay, PartDocument partDoc, UserDefinedPattern udPattern, ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
        {
            int dimCount = 0;

            SolidEdgePart_VALRETIA.RefPlane holePlane = null;
            SolidEdgePart_VALRETIA.Profiles profiles;

            bool sketchFound = false;

            double holeDiameter = GetUserPattenHoleDiameter(udPattern);

            // If PatternPlane fails or is not a RefPlane, holePlane stays null and the else branch
            // adds an error entry.
            try
            {
                holePlane = udPattern.PatternPlane as SolidEdgePart_VALRETIA.RefPlane;
            }
            catch { }

            if (holePlane != null)
            {

                foreach (SolidEdgePart_VALRETIA.ProfileSet profSet in partDoc.ProfileSets)
                {


                    profiles = profSet.Profiles;
                    if (profiles != null)
                    {
                        foreach (SolidEdgePart_VALRETIA.Profile prof in profiles)
                        {

                            try
                            {
                                if (prof.Plane.Equals(holePlane)
                                    && prof.Dimensions != null)
                                {
                                    SolidEdgeFrameworkSupport_VALRETIA.Dimensions dims = prof.Dimensions as SolidEdgeFrameworkSupport_VALRETIA.Dimensions;

                                    // A profile on the right plane that has no dimensions does not
                                    // end the search.
                                    if (dims.Count > 0)
                                    {
                                        dimCount = AddHoleDimsToDict(dimDictionay, dims, udPattern.DisplayName, holeDiameter, true, defaultCalculationType, modelOptions);
                                        sketchFound = true;
                                    }
                                }
                            }
                            catch { }


                        }
                    }

                    if (sketchFound)
                        break;
                }
            }
            else
            {
                logger.ErrorFormat("Error getting hole plane: {0}", udPattern.DisplayName);
                // Without a plane no dimension can be matched, so a single entry keyed by the
                // pattern's system name carries the DimHoleError2 message.
                dimCount = AddHoleDimsErrorToDict(dimDictionay, udPattern.DisplayName, udPattern.SystemName, holeDiameter, true, defaultCalculationType, modelOptions);
            }

            return dimCount;
        }

        /// <summary>
        /// Each call handles the dimensions of one hole or pattern sketch. holeHasClassOrTolerance
        /// records whether the sketch already has a diameter dimension with a class or tolerance,
        /// and a later such dimension gets the DimHoleError1 message formatted with the hole name.
        /// Dimensions already in the dictionary from the variable query are updated in place, and
        /// the others are added.
        /// </summary>
        private static int AddHoleDimsToDict(DimDictionay dimDictionay, Dimensions dims, string holeName, double holeDiameter, bool IsUserPattern, ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
        {
            SEComputedDimTolInfo computedDim;

            int dimCount = 0;
            bool holeHasClassOrTolerance = false;

            // Dimensions is 1-based.
            for (int k = 1; k <= dims.Count; k++)
            {
                SolidEdgeFrameworkSupport_VALRETIA.Dimension aktDim = dims.Item(k);

                if (!(dimDictionay.ContainsKey(aktDim.SystemName)))
                {

                    // dim not already found

                    if (aktDim.Constraint != true && aktDim.Formula == "")
                    {

                        // Reached only for dimensions that are not constraints and have an empty
                        // formula; any other new dimension is not added at all.
                        computedDim = new SEComputedDimTolInfo(aktDim, modelOptions);

                        // With a known diameter, only dimensions equal to it within 1e-6 are kept.
                        // Example: a diameter of 10 with sketch dimensions 10 (with tolerance), 25
                        // and 10 (with class) adds the first without a message and sets the flag,
                        // skips 25, and adds the third with DimHoleError1.
                        if (holeDiameter > 0.0)
                        {
                            if (MathExt.EqualWithTolerance(aktDim.Value, holeDiameter, 1e-6))
                            {
                            
                                string errorMessage = "";

                                if (holeHasClassOrTolerance)
                                {
                                    // this hole already has dimension with tolerance/class. Set this hole to readonly
                                    if (computedDim.DimInfo.HasClass || computedDim.DimInfo.HasTolerance)
                                    {
                                        errorMessage = String.Format(modelOptions.DimHoleError1, holeName);
                                    }
                                }

                                computedDim.SetHoleProperties(aktDim, modelOptions, true, IsUserPattern, holeName, errorMessage);

                                dimDictionay.Add(aktDim.SystemName, computedDim);

                                dimCount++;

                                if (computedDim.DimInfo.HasClass || computedDim.DimInfo.HasTolerance)
                                {
                                    holeHasClassOrTolerance = true;
                                }
                            }
                        }
                        else
                        {
                            // With a diameter of zero or less, every remaining dimension of the
                            // sketch is added as a hole dimension carrying DimHoleError2, and each
                            // one is counted.
                            computedDim.SetHoleProperties(aktDim, modelOptions, true, IsUserPattern, holeName, String.Format(modelOptions.DimHoleError2, holeName));

                            dimDictionay.Add(aktDim.SystemName, computedDim);
                            dimCount++;

                        }
                    }
                }
                else
                {
                    // dim already found

                    computedDim = dimDictionay[aktDim.SystemName];

                    // An existing entry is claimed only when it has a class or tolerance and its
                    // CAM nominal value, not the sketch value, matches the diameter. Only the
                    // first such entry is counted, later ones get DimHoleError1 and are not
                    // counted, and entries without class or tolerance are left unchanged. With an
                    // unknown diameter, only existing diameter or radial dimensions are marked
                    // with DimHoleError2, and none of them is counted.
                    if (holeDiameter > 0.0)
                    {


                        if (computedDim.DimInfo.HasClass || computedDim.DimInfo.HasTolerance)
                        {
                            if (MathExt.EqualWithTolerance(computedDim.DimCamAction.DimNominalValue, holeDiameter, 1e-6))
                            {
                                if (holeHasClassOrTolerance)
                                {
                                    // this hole already has dimension with tolerance/class. Set this hole to readonly
                                   computedDim.SetHoleProperties(aktDim, modelOptions, true, IsUserPattern, holeName, String.Format(modelOptions.DimHoleError1, holeName));
                                }
                                else
                                {
                                    holeHasClassOrTolerance = true;
                                    dimCount++;

                                    computedDim.SetHoleProperties(aktDim, modelOptions, true, IsUserPattern, holeName, "");
                                }
                            }

                        }

                        
                    }
                    else if (computedDim.DimInfo.DimType == DimTypeConstants.igDiameterDim || computedDim.DimInfo.DimType == DimTypeConstants.igRadialDim)
                    {
                        // radius or diameter -> set hole
                        computedDim.SetHoleProperties(aktDim, modelOptions, true, IsUserPattern, holeName, String.Format(modelOptions.DimHoleError2, holeName));
                    }

                }
            }

            return dimCount;
        }


        /// <summary>
        /// Creates an entry with no dimension behind it, named after the hole and keyed by the
        /// hole's system name, and always returns 1. Dictionary.Add throws if that key already
        /// exists, and the exception propagates to the caller.
        /// </summary>
        private static int AddHoleDimsErrorToDict(DimDictionay dimDictionay, string holeName, string holeSystemName, double holeDiameter, bool IsUserPattern, ToolOptionValues.ETypeOfCalculation defaultCalculationType, ModelOptions modelOptions)
        {
            int dimCount = 0;
           
                       
            SEComputedDimTolInfo computedDim = new SEComputedDimTolInfo(null, modelOptions);
            computedDim.Name = holeName;
            computedDim.SystemName = holeSystemName;

            computedDim.SetHoleProperties(null, modelOptions, true, IsUserPattern, holeName, String.Format(modelOptions.DimHoleError2, holeName));

            dimDictionay.Add(holeSystemName, computedDim);
            dimCount++;

            return dimCount;
        }
    }
}
