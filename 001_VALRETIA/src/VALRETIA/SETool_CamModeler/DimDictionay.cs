/*
 * Collects the dimensions of a Solid Edge part into a dictionary keyed by each dimension's system
 * name, with tolerance and CAM data per entry, and keeps summary counts over them. ReadPartDims
 * fills the dictionary from the document's variable query, then lets PartHoles add or mark hole
 * dimensions, then refreshes every entry and rebuilds the counts. Progress events fire once before
 * the loop and once per queried variable. The later methods change which entries are selected and
 * which calculation type they carry, and they also write into the ModelOptions object given to the
 * constructor, so the caller sees those changes. Counts and flags only mean something after
 * ReadPartDims has run.
 */
using System;
using System.Collections.Generic;

using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;

using VALRETIA.SolidEdge.Basic;

using SolidEdgeConstants_VALRETIA;

using VALRETIA.ToolsBase;
using VALRETIA.Framework.Math;
using VALRETIA.PartExtractor;


namespace VALRETIA.SETool_CamModeler
{
    class DimDictionay : Dictionary<string, SEComputedDimTolInfo>
    {
        /// <summary>
        /// Private, so an instance can only be created with both option objects.
        /// </summary>
        private DimDictionay() { }

        /// <summary>
        /// Hole processing is on by default, and whether synchronous variables are queried follows
        /// the model options at construction time; either flag can be changed before ReadPartDims.
        /// </summary>
        public DimDictionay(ToolPrivateOptions privateOptions, ModelOptions modelOptions)
        {
            this.PrivOptions = privateOptions;
            this.ModelOptions = modelOptions;
            IsCAMModel = false;
            HasDimensionWithCAMAttributes = false;

            this.ProcessSynchronous = this.ModelOptions.ProcessSynchDimensions;
            this.ProcessHoles = true;
        }

        public delegate void ProgressEvent();

        internal ToolPrivateOptions PrivOptions { get; private set; }

        internal ModelOptions ModelOptions { get; private set; }

        /// <summary>
        /// Counts CAM-enabled dimensions with a class plus CAM-enabled dimensions with a tolerance,
        /// so a dimension with both counts twice. Example: 5 with class, 2 of them not enabled, and
        /// 3 with tolerance, 1 of them not enabled, give 3 + 2 = 5. The setter does nothing.
        /// </summary>
        internal int DimsPossibleCount
        {
            private set { }

            get
            {
                return this.DimsWithClassCount - this.DimsNotDrivingWithClassCount + this.DimsWithToleranceCount - this.DimsNotDrivingWithToleranceCount;
            }
        }

        internal int DimsWithToleranceCount { get; private set; }
        internal int DimsNotDrivingWithToleranceCount { get; private set; }

        internal int DimsWithClassCount { get; private set; }
        internal int DimsNotDrivingWithClassCount { get; private set; }

        /// <summary>
        /// Set only by ReadPartDims from PartHoles; CalculateSummary does not reset it.
        /// </summary>
        internal int HoleDimCount { get; private set; }

        internal int DimsDrivingWithFormulaCount { get; private set; }

        internal int DimsCountWithError { get; private set; }

        internal bool IsCAMModel { get;  private set; }

        internal bool HasDimensionWithCAMAttributes { get; private set; }

        internal bool DimensionErrorsFound { get; private set; }

        internal bool CamSavedDimensionsFound { get; private set; }
        internal bool CamDimensionsFound { get; private set; }

        /// <summary>
        /// Holds the number of queried variables and is set just before InitProgressEvent, so
        /// handlers can read ProgressSteps to size their range.
        /// </summary>
        private int _ProgressSteps = 0;

        internal int ProgressSteps
        {
            private set
            {
                this._ProgressSteps = value;
            }
            get
            {
                return this._ProgressSteps;
            }
        }

        internal bool ProcessSynchronous { get; set; }
        internal bool ProcessHoles { get; set; }


        /// <summary>
        /// Event for start of progress range.
        /// </summary> 
        public event ProgressEvent InitProgressEvent;

        /// <summary>
        /// Event for next progress bar step.
        /// </summary> 
        public event ProgressEvent NextProgressStepEvent;

        /// <summary>
        /// The handler is copied to a local first, so an unsubscribe between the null check and the
        /// call cannot leave a null delegate to invoke.
        /// </summary>
        protected virtual void OnRaiseProgressInit()
        {
            ProgressEvent handler = InitProgressEvent;
            if (handler != null)
            {
                handler();
            }
        }

        protected virtual void OnRaiseProgressNext()
        {
            ProgressEvent handler = NextProgressStepEvent;
            if (handler != null)
            {
                handler();
            }
        }



        private static log4net.ILog logger = log4net.LogManager.GetLogger(
                                System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Sets IsCAMModel from isCam and fills the dictionary from PartDoc. An exception escaping
        /// the main steps sets DimensionErrorsFound instead of propagating, and entries added
        /// before the failure stay in the dictionary. vars, varlist and PartDoc itself are passed
        /// to ReleaseCOM at the end in either case.
        /// </summary>
        internal void ReadPartDims(PartDocument PartDoc, bool isCam)
        {
            Variables vars = null;
            VariableList varlist = null;

            string tolFileString = "";
            IsCAMModel = isCam;

            try
            {
                // The classification file is optional: if the global parameter cannot be read,
                // tolFileString stays empty and is still handed to SEDimToleranceInfo.
                try
                {
                    object classFile = null;
                    PartDoc.Application.GetGlobalParameter(ApplicationGlobalConstants.seApplicationGlobalClassificationFile, ref classFile);
                    tolFileString = classFile.ToString();
                }
                catch { }

                vars = (SolidEdgeFramework_VALRETIA.Variables)PartDoc.Variables;

                // With synchronous processing the query returns both variables and dimensions; the
                // loop keeps only items that cast to Dimension.
                if (ProcessSynchronous)
                {
                    varlist = vars.Query("*", null, VariableVarType.SeVariableVarTypeBoth, false) as SolidEdgeFramework_VALRETIA.VariableList;
                }
                else
                {
                    varlist = vars.Query("*", null, VariableVarType.SeVariableVarTypeDimension, false) as SolidEdgeFramework_VALRETIA.VariableList;
                }

                // An empty query skips the progress events and the format settings, but holes are
                // still processed below.
                if (varlist.Count > 0)
                {
                    this._ProgressSteps = varlist.Count;
                    OnRaiseProgressInit();

                    // These settings are set through the type names SEDimToleranceInfo and
                    // SEDimInfo, so they apply to every info object created afterwards and not
                    // only to this dictionary.
                    SEDimToleranceInfo.SEClassesFile = tolFileString;
                    SEDimToleranceInfo.ProcessUnitTolerances = true;
                    SEDimInfo.ShowTrailingZeros = true;

                    // The COM list is 1-based, so the loop runs from 1 to Count inclusive.
                    for (int l = 1; l <= varlist.Count; l++)
                    {

                        SEComputedDimTolInfo computedDim;

                        try
                        {
                            // The step is raised before the cast, so non-dimension variables and
                            // failed items still advance the progress bar, and the total number of
                            // steps matches varlist.Count.
                            OnRaiseProgressNext();


                            SolidEdgeFrameworkSupport_VALRETIA.Dimension dim = varlist.Item(l) as SolidEdgeFrameworkSupport_VALRETIA.Dimension;

                            if (dim != null)
                            {
                                try
                                {
                                    computedDim = new SEComputedDimTolInfo(dim, ModelOptions);
                                    logger.DebugFormat("Dim {0}, Error={1}, CAM Selected={2}", computedDim.DimInfo, computedDim.DimInfo.TolErrorMessage, computedDim.GetUsableForCAM(ModelOptions.DimensionSelectOption));
                                    // Add throws on a system name that is already present; the
                                    // catch below swallows the exception, so the first entry for a
                                    // name is kept and the loop goes on.
                                    Add(computedDim.DimInfo.SystemName, computedDim);
                                }
                                finally
                                {
                                    // free com object
                                    ToolBaseFunctions.ReleaseCOM(dim);
                                }
                            }
                        }
                        catch
                        {

                        }

                    }

                }

                // Holes are processed after the variable loop, so PartHoles finds dimensions that
                // were already read by their system name and marks them instead of adding them
                // twice.
                if (ProcessHoles)
                {
                    HoleDimCount = PartHoles.AddHoleDimensions(this, PartDoc, ModelOptions.DefaultCalculationType, this.ModelOptions);
                }


                // Every entry, hole entries included, gets its CAM action and display values
                // refreshed before the counts are rebuilt.
                UpdateDimInfos();
                CalculateSummary();

            }
            catch (Exception)
            {
                // A failure anywhere above, including inside CalculateSummary, which first clears
                // this flag, leaves the flag set to true.
                DimensionErrorsFound = true;
            }



            ToolBaseFunctions.ReleaseCOM(varlist);
            ToolBaseFunctions.ReleaseCOM(vars);
            ToolBaseFunctions.ReleaseCOM(PartDoc);
        }



        /// <summary>
        /// Applies calcType only to entries that are both CAM-enabled and selected; every other
        /// entry is forced to noCalc, and then the display values of all entries are recomputed.
        /// </summary>
        internal void ChangeToCalcType(ToolOptionValues.ETypeOfCalculation calcType)
        {
            foreach (SEComputedDimTolInfo sedi in this.Values)
            {
                ToolOptionValues.ETypeOfCalculation setCalcType = ToolOptionValues.ETypeOfCalculation.noCalc;
                if (sedi.IsCAMEnabled && sedi.IsSelected)
                {
                    setCalcType = calcType;
                }

                sedi.UpdateCamAction(setCalcType, this.ModelOptions);
                sedi.UpdateDisplayValues(PrivOptions, IsCAMModel);
            }
        }

        /// <summary>
        /// Takes the calculation option of the first CAM-enabled, selected entry as the reference
        /// and returns true at the first such entry that differs. Example: options A, A, B return
        /// true at the third, while zero or one qualifying entry returns false.
        /// </summary>
        internal bool FindIfDifferentCalcTypesExist()
        {
            bool hasOne = false;
            ToolOptionValues.ETypeOfCalculation last = ToolOptionValues.ETypeOfCalculation.noCalc;

            foreach (SEComputedDimTolInfo sedi in this.Values)
            {
                if (sedi.IsCAMEnabled && sedi.IsSelected)
                {
                    if (!hasOne)
                    {
                        hasOne = true;
                        last = sedi.DimCamAction.CalculationOption;
                    }

                    if (sedi.DimCamAction.CalculationOption != last)
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Stores the option in the shared ModelOptions, then reselects every entry: UserDefined
        /// selects the entries that carry a CAM attribute, and any other option asks each entry
        /// whether it is usable for CAM under that option.
        /// </summary>
        internal void SetFilter(ToolOptionValues.EDimSelectOption dimToleranceSelectOption)
        {
            this.ModelOptions.DimensionSelectOption = dimToleranceSelectOption;

            foreach (SEComputedDimTolInfo sedi in this.Values)
            {

                if (dimToleranceSelectOption != ToolOptionValues.EDimSelectOption.UserDefined)
                {
                    sedi.IsSelected = sedi.GetUsableForCAM(dimToleranceSelectOption);
                }
                else
                {
                    sedi.IsSelected = sedi.HasCamAttribute;
                }

                // Selected entries without a calculation get the default type, selected entries
                // that already have one keep it, and deselected entries go back to noCalc.
                if (sedi.IsSelected)
                {
                    if (sedi.DimCamAction.CalculationOption == ToolOptionValues.ETypeOfCalculation.noCalc)
                    {
                        sedi.UpdateCamAction(this.ModelOptions.DefaultCalculationType, this.ModelOptions);
                    }
                }
                else
                {
                    sedi.UpdateCamAction(ToolOptionValues.ETypeOfCalculation.noCalc, this.ModelOptions);
                }
            }
        }

        /// <summary>
        /// HasDimensionWithCAMAttributes is only ever set to true here and only the constructor
        /// sets it to false, so once set it stays true across later calls. Each entry's current
        /// calculation option is applied again, so its CAM action reflects the current
        /// ModelOptions.
        /// </summary>
        internal void UpdateDimInfos()
        {
            foreach (SEComputedDimTolInfo sedi in this.Values)
            {
                if (sedi.HasCamAttribute)
                {
                    HasDimensionWithCAMAttributes = true;
                }

                sedi.UpdateCamAction(sedi.DimCamAction.CalculationOption, this.ModelOptions);
                sedi.UpdateDisplayValues(this.PrivOptions, IsCAMModel);
            }
        }

        /// <summary>
        /// Rebuilds every counter and flag from zero except HoleDimCount. An entry with a tolerance
        /// error, a dimension error or its own error is counted only as an error and is left out of
        /// the class, tolerance and formula counts, but its CAM attribute is still examined.
        /// </summary>
        private void CalculateSummary()
        {
            this.DimensionErrorsFound = false;
            this.DimsCountWithError = 0;

            this.DimsWithClassCount = 0;
            this.DimsNotDrivingWithClassCount = 0;
            this.DimsDrivingWithFormulaCount = 0;
            this.DimsWithToleranceCount = 0;
            this.DimsNotDrivingWithToleranceCount = 0;
            this.CamSavedDimensionsFound = false;
            this.CamDimensionsFound = false;

            foreach (SEComputedDimTolInfo sedi in this.Values)
            {
                if (sedi.DimInfo.TolError || sedi.DimInfo.DimError || sedi.HasError)
                {
                    this.DimsCountWithError++;
                    this.DimensionErrorsFound = true;
                }

                else
                {
                    if (sedi.DimInfo.HasClass)
                    {
                        this.DimsWithClassCount++;

                        if (sedi.IsCAMEnabled != true)
                        {
                            this.DimsNotDrivingWithClassCount++;
                        }
                    }

                    if (sedi.DimInfo.HasTolerance)
                    {
                        this.DimsWithToleranceCount++;

                        if (sedi.IsCAMEnabled != true)
                        {
                            this.DimsNotDrivingWithToleranceCount++;
                        }
                    }

                    if (sedi.DimInfo.IsDriving && sedi.HasFormula == true)
                    {
                        this.DimsDrivingWithFormulaCount++;
                    }

                }

                // Entries with a CAM attribute set CamSavedDimensionsFound when their CAM action
                // has a nominal value, and set CamDimensionsFound otherwise.
                if (sedi.HasCamAttribute)
                {
                    if (sedi.DimCamAction.DimensionHasNominalValue)
                    {
                        this.CamSavedDimensionsFound = true;
                    }
                    else
                    {
                        this.CamDimensionsFound = true;
                    }
                }
            }

            // This changes the select option in the shared ModelOptions only; the entries are not
            // reselected here.
            if (IsCAMModel || CamDimensionsFound || CamSavedDimensionsFound)
            {
                // don't use finish mill in filter for process modes
                this.ModelOptions.DimensionSelectOption = ToolOptionValues.EDimSelectOption.UserDefined;
            }

        }

    }

}
