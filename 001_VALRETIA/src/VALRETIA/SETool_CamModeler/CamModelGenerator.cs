/*
 * Builds a CAM variant of a Solid Edge part. FillActions collects the dimension actions to apply.
 * CreateCAMModel then saves the active part as a temp copy, rewrites the copy's dimensions to
 * calculated values, tags its first model with generation attributes and saves it under a derived
 * target name. The nested CamExportFileHandler owns the file side: it derives the target directory
 * and name from the active part, suffix option and calculation type, deletes a stale temp file and
 * an existing target, and saves the result. Other entry points work in place on an open part:
 * applying CAM values, restoring nominal values, and writing or clearing per-dimension calculation
 * attributes. GetCAMModelAttributes reads the stored settings back and copies them into the shared
 * ModelConfig.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;

using Dim = SolidEdgeFrameworkSupport_VALRETIA.Dimension;

namespace VALRETIA.SETool_CamModeler
{
    internal partial class CamModelGenerator
    {
        /// <summary>
        /// Names of the attributes in the model's attribute set. SetCAMModelAttributes writes them
        /// and GetCAMModelAttributes reads them by these exact strings, so renaming one leaves the
        /// values in already generated parts unreadable.
        /// </summary>
        internal const string ATTR_IS_CAM_MODEL = "IsCamModel";
        internal const string ATTR_GEN_MODE = "CAMGenerateMode";
        internal const string ATTR_DATE_CAM_MODEL = "CamModelGenerateDate";
        internal const string ATTR_DEF_CALCULATION = "Calculation";
        internal const string ATTR_DIM_FILTER = "DimensionFilter";
        internal const string ATTR_USE_SYNCH = "UseSynchDimensions";

        /// <summary>
        /// Message sink for every error this class reports. The constructor substitutes a new
        /// Common.Messages when null is passed, so the Show calls need no null checks.
        /// </summary>
        Common.Messages Mesg;
        /// <summary>
        /// Filled by FillActions and walked by SetCamDimensions. It holds only actions of
        /// dimensions that are CAM enabled, selected and flagged for calculation.
        /// </summary>
        List<CamDimAction> _DimActions;
        /// <summary>
        /// Zusatzinfo casts these values to int and uses them as indexes into
        /// ModelConfig.AutoFileSuffixTexts, so their order must match that array.
        /// </summary>
        internal enum ECalcSummaryMethod { maximum = 0, mean = 1, minimum = 2, mixed = 3 };
        /// <summary>
        /// Set by FillActions when any dimension drives through a formula. ApplyCamDimensions and
        /// DoActionsInPart pass it to SetCamDimensions, which then empties the formula of every
        /// dimension before values are written.
        /// </summary>
        bool RemoveAllFormulas;
        /// <summary>
        /// The handler receives the same modelConfig argument. GetCAMModelAttributes overwrites
        /// some of this object's options with values stored in a part.
        /// </summary>
        ModelOptions ModelConfig;

        /// <summary>
        /// Stored as its integer value in the ATTR_GEN_MODE attribute, and GenerateUndefined read
        /// back is ignored. GenerateFromPartCopy makes DoActionsInPart move the copy to synchronous
        /// mode and force each acted-on dimension to driving.
        /// </summary>
        internal enum EModelGenerateMode
        {
            GenerateUndefined = 0,
            GenerateNewModelFile = 1,
            GenerateInPlace = 2,
            GenerateFromPartCopy = 3,
        }

        // Constructor
        internal CamModelGenerator(ModelOptions modelConfig, string PartFileName, Common.Messages messages)
        {
            Mesg = messages;
            if (Mesg == null)
            {
                Mesg = new Common.Messages();
            }
            _DimActions = new List<CamDimAction>();
            ModelConfig = modelConfig;
            // The handler fixes its CalculateSummaryMethod from DefaultCalculationType in its own
            // constructor. Later changes to that option on ModelConfig, including those made by
            // GetCAMModelAttributes, do not update it.
            CamFileHandler = new CamExportFileHandler( modelConfig, Mesg);
            // SetPartFile must come before SetTargetPath, because with UserDefinedPath false the
            // target directory is taken from ActivePartFileName.
            CamFileHandler.SetPartFile(PartFileName);
            CamFileHandler.CustSuffix = modelConfig.SuffixText;
            // The setter turns an unknown suffix option into NoSuffix. The suffix text is rebuilt
            // on every read of TargetFileName, so CustSuffix takes effect whether it is set before
            // or after this line.
            CamFileHandler.FileSuffixOption = modelConfig.SuffixMethod;
            CamFileHandler.SetTargetPath(modelConfig.UserDefinedPath, modelConfig.OutFilePath);
            CamFileHandler.Comment = modelConfig.Comment;
        }

        /// <summary>
        /// Created in the constructor and never replaced. CreateCAMModel and DoActionsInPart route
        /// all file work through it.
        /// </summary>
        internal CamExportFileHandler CamFileHandler { get; }

        /// <summary>
        /// The list of computed dimension actions for the CAM model
        /// </summary>
        internal List<CamDimAction> DimActions { get { return _DimActions; } }

        /// <summary>
        /// Set only by GetCAMModelAttributes from a part tagged as a CAM model. It stays at
        /// DateTime's default when no such part was read or the stored text does not parse.
        /// </summary>
        internal DateTime CamModelGenerateUTCDate { get; private set; }

        /// <summary>
        /// True only for an ordered-mode part whose design edgebar holds exactly four features, the
        /// fourth of them a CopiedPart. Any exception is swallowed and yields false; that includes
        /// the null reference raised when doc is not a PartDocument.
        /// </summary>
        internal static bool IsPartCopyModel(object doc)
        {
            bool result = false;
            try
            {
                PartDocument partDoc = doc as PartDocument;
                if (partDoc.ModelingMode == ModelingModeConstants.seModelingModeOrdered && 
                    partDoc.DesignEdgebarFeatures.Count == 4 &&
                    partDoc.DesignEdgebarFeatures.Item(4) is CopiedPart)
                {
                    result = true;
                }
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Empties the action list and the handler's part name. With no part name TargetFileName
        /// returns an empty string, so CreateCAMModel returns false until SetPartFile is called
        /// again.
        /// </summary>
        internal void ClearActions()
        {
            _DimActions.Clear();
            CamFileHandler.SetPartFile("");
        }

        /// <summary>
        /// Rebuilds the list from scratch, so repeated calls never accumulate duplicate actions.
        /// </summary>
        internal void FillActions(DimDictionay DimList)
        {
            _DimActions.Clear();
            // Decided once for the whole dictionary: a single driving dimension with a formula
            // makes SetCamDimensions remove formulas from all dimensions of the part.
            RemoveAllFormulas = DimList.DimsDrivingWithFormulaCount > 0;
            foreach (SEComputedDimTolInfo di in DimList.Values)
            {
                // All three conditions must hold. A dimension that is deselected, not enabled or
                // set to no calculation is left out, even when it carries a stored attribute.
                if (di.IsCAMEnabled)
                {
                    if (di.DimCamAction.DoCalculation && di.IsSelected)
                    {
                        _DimActions.Add(di.DimCamAction);
                    }
                }
            }
        }

        /// <summary>
        /// Creates a new model file; and modifies dimensions with rounded values
        /// </summary>
        internal bool CreateCAMModel(SolidEdgeFramework_VALRETIA.Application SEAppl)
        {
            // Steps in order: find the active part, refuse when it is the temp file, delete the
            // old temp file and target, save and open a copy, edit it, save it as the target,
            // delete the temp file and reactivate the original. Any failure returns false; true
            // comes only from a complete pass.
            SolidEdgePart_VALRETIA.PartDocument oDoc = null;
            SolidEdgePart_VALRETIA.PartDocument oRefDoc = null;

            // save the file under its new name (close an open file, first)
            if (!String.IsNullOrEmpty(CamFileHandler.TargetFileName))
            {
                // TargetFileName is empty when no part file is set or ModelConfig is null. The
                // temp path ignores the part name: with the empty output path passed here it is
                // CAM_Temp.par in VALRETIA\Temp under the roaming application data folder, created
                // if missing.
                string TempFile = CamFileHandler.BuildTempFileName(CamFileHandler.ActivePartFileName, "");
                try
                {
                    oDoc = SEAppl.ActiveDocument as SolidEdgePart_VALRETIA.PartDocument;
                }
                catch (Exception)
                {
                    // may be no open active document exists
                }
                if (oDoc != null)
                {
                    // PrepareFiles deletes the temp file and SaveCopyAs writes to it, so
                    // generation is refused when that file is the document currently open.
                    if( oDoc.FullName == TempFile)
                    {
                        Mesg.Show("CloseTempFile", Common.Messages.ESeverty.Error, "Messages");
                        return false;
                    }
                    // Deletes a leftover temp file and an existing target, asking first when
                    // message forms are shown. A No answer or a failed delete aborts before
                    // anything is written.
                    if (!CamFileHandler.PrepareFiles(TempFile, true))
                    {
                        return false;
                    }
                    // Alerts are switched off only while the copy is saved, edited and re-saved;
                    // the finally below switches them back on, also when an action throws.
                    SEAppl.DisplayAlerts = false;
                    try
                    {
                        // Only the copy opened from the temp file is edited; the original document
                        // stays open and is not changed.
                        oRefDoc = SaveActiveDocumentAsTempFile(SEAppl, oDoc, TempFile);
                        if (oRefDoc != null)
                        {
                            if (this.DoActionsInPart(oRefDoc))
                            {
                                // On success the handler has already closed the copy, so only the
                                // original remains to be reactivated.
                                if (CamFileHandler.SaveCAMPartAndDeleteTmpFile(oRefDoc, TempFile))
                                {
                                    // DoIdle lets the application finish pending work from the
                                    // save and close before the original is activated again.
                                    SEAppl.DoIdle();
                                    oRefDoc = null;
                                    oDoc.Activate();
                                    oDoc = null;
                                }
                                else
                                {
                                    SEAppl.DoIdle();
                                    return false; // save failed
                                }
                            }
                            else
                            {
                                // The actions failed, so the copy is closed without saving. The
                                // temp file stays on disk until PrepareFiles deletes it at the
                                // next run.
                                oRefDoc.Close(false);
                                return false;  // Error (canceled by user)
                            }
                        }
                        else
                        {
                            return false; // no active document
                        }
                        return true; // save ok
                    }
                    finally
                    {
                        SEAppl.DisplayAlerts = true;
                    }
                }
                else
                {
                    return false; // no document is open, we are lost
                }
            }
            else
            {
                return false; // no name defined, we are lost
            }
        }

        /// <summary>
        /// Works in place on an open part: tolerances are kept, dimensions are not forced to
        /// driving, and formulas are removed only when FillActions saw a driving formula. With no
        /// collected actions it returns false without touching the part.
        /// </summary>
        internal bool ApplyCamDimensions(PartDocument ParDoc)
        {
            if (DimActions.Count > 0)
            {
                return SetCamDimensions(ParDoc, RemoveAllFormulas, false, true, false);
            }
            return false;
        }

        /// <summary>
        /// Resets every dimension that carries a CAM attribute to its nominal value and removes the
        /// attribute.
        /// </summary>
        internal bool RestoreNominalDimensions(PartDocument ParDoc, DimDictionay Dims)
        {
            return SetNominalDimensions(ParDoc, Dims, true);
        }

        /// <summary>
        /// True only when every dimension that needed its attribute written or cleared was found by
        /// name.
        /// </summary>
        internal bool SaveCalculatedDimensionInfos(PartDocument ParDoc, DimDictionay Dims)
        {
            return SaveDimensionCalculations(ParDoc, Dims);
        }

        /// <summary>
        /// Removes the attribute from every dimension that has one. Names that are not found are
        /// reported through Mesg by GetDimByName.
        /// </summary>
        internal void ClearCalculatedInfos(PartDocument ParDoc, DimDictionay Dims)
        {
            ClearDimensionCalculations(ParDoc, Dims);
        }

        /// <summary>
        /// Writes the generation settings into the attribute set on the part's first model. Enums
        /// are stored as integers, booleans as True or False and the time in the invariant sortable
        /// form, which is the text GetCAMModelAttributes parses back.
        /// </summary>
        internal void SetCAMModelAttributes(SolidEdgePart_VALRETIA.PartDocument parDoc, bool isCAM, ModelOptions ModelOptions)
        {
            VALRETIA.SolidEdge.Model.SEAttributes Atts = new VALRETIA.SolidEdge.Model.SEAttributes();
            Atts.AttributeListName = "PBUCAMAction";
            SolidEdgePart_VALRETIA.Model oMod = parDoc.Models.Item(1);
            Atts.SetAttributeByName( oMod, ATTR_IS_CAM_MODEL, isCAM.ToString());

            Atts.SetAttributeByName( oMod, ATTR_GEN_MODE, ((int)ModelOptions.GenerateMode).ToString());

            System.Globalization.CultureInfo Info = System.Globalization.CultureInfo.InvariantCulture;
            // The sortable format carries no time zone marker, so the value read back by
            // GetCAMModelAttributes is UTC only by convention.
            Atts.SetAttributeByName( oMod, ATTR_DATE_CAM_MODEL, DateTime.UtcNow.ToString("s", Info));
            Atts.SetAttributeByName( oMod, ATTR_DEF_CALCULATION, ((int)ModelOptions.DefaultCalculationType).ToString());
            
            Atts.SetAttributeByName( oMod, ATTR_DIM_FILTER, ((int)ModelOptions.DimensionSelectOption).ToString());
            
            Atts.SetAttributeByName( oMod, ATTR_USE_SYNCH, ModelOptions.ProcessSynchDimensions.ToString());
        }

        /// <summary>
        /// Deletes the whole attribute set, so a later GetCAMModelAttributes finds no attributes
        /// and returns false.
        /// </summary>
        internal void DeleteCAMModelAttributes(SolidEdgePart_VALRETIA.PartDocument parDoc)
        {
            VALRETIA.SolidEdge.Model.SEAttributes Atts = new VALRETIA.SolidEdge.Model.SEAttributes();
            Atts.AttributeListName = "PBUCAMAction";
            SolidEdgePart_VALRETIA.Model oMod = parDoc.Models.Item(1);
            Atts.DeleteAttributeSetByName( oMod, Atts.AttributeListName );
         }

        /// <summary>
        /// Returns whether the part is tagged as a CAM model. Stored settings are copied into
        /// ModelConfig only for tagged parts, and each only when it parses and passes its check;
        /// otherwise the current option stays.
        /// </summary>
        internal bool GetCAMModelAttributes(SolidEdgePart_VALRETIA.PartDocument ParDoc)
        {

            VALRETIA.SolidEdge.Model.SEAttributes _GenerateInfo = new VALRETIA.SolidEdge.Model.SEAttributes();
            _GenerateInfo.AttributeListName = "PBUCAMAction";
            SolidEdgePart_VALRETIA.Model oMod = ParDoc.Models.Item(1);
            if (_GenerateInfo.GetAttributesCount( oMod ) > 0)
            {
                bool isCAM;
                // A missing or unparsable value leaves isCAM false, so the part counts as not
                // generated and nothing is copied.
                Boolean.TryParse(_GenerateInfo.GetAttributeByName( oMod, ATTR_IS_CAM_MODEL), out isCAM);
                int attValue;
                bool attValueBool;
                DateTime attDateValue;
                EModelGenerateMode modelGenerateMode = EModelGenerateMode.GenerateUndefined;
                ToolOptionValues.EDimSelectOption modelSelectOpt = ToolOptionValues.EDimSelectOption.UserDefined;

                if (isCAM)
                {
                    // update the model configuration with the file information
                    if (int.TryParse(_GenerateInfo.GetAttributeByName( oMod, ATTR_GEN_MODE), out attValue))
                    {
                        // The only value skipped here is GenerateUndefined.
                        modelGenerateMode = (EModelGenerateMode)attValue;
                        if( modelGenerateMode != EModelGenerateMode.GenerateUndefined)
                        {
                            ModelConfig.GenerateMode = modelGenerateMode;
                        }
                    }
                    if (int.TryParse(_GenerateInfo.GetAttributeByName( oMod, ATTR_DEF_CALCULATION), out attValue))
                    {
                        // A number that is not a defined calculation type, or the undefined type,
                        // leaves the current default calculation type as it is.
                        if (Enum.IsDefined(typeof(ToolOptionValues.ETypeOfCalculation), attValue) && attValue != (int)ToolOptionValues.ETypeOfCalculation.undefined)
                        {
                            ModelConfig.DefaultCalculationType = (ToolOptionValues.ETypeOfCalculation)attValue;
                        }
                    }
                    if (int.TryParse(_GenerateInfo.GetAttributeByName( oMod, ATTR_DIM_FILTER), out attValue))
                    {
                        if (Enum.IsDefined(typeof(ToolOptionValues.EDimSelectOption), attValue))
                        {
                            modelSelectOpt = (ToolOptionValues.EDimSelectOption)attValue;
                            // SelectDimsWithClassAndTol is never copied back from a part; when it
                            // is stored, the current selection option stays.
                            if (modelSelectOpt != ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol)
                            {
                                ModelConfig.DimensionSelectOption = modelSelectOpt;
                            }
                        }
                    }
                    if (bool.TryParse(_GenerateInfo.GetAttributeByName( oMod, ATTR_USE_SYNCH), out attValueBool))
                    {
                        ModelConfig.ProcessSynchDimensions = attValueBool;
                    }

                    // Parsed with the current culture; the invariant sortable form written by
                    // SetCAMModelAttributes reads the same in any culture.
                    if (DateTime.TryParse(_GenerateInfo.GetAttributeByName( oMod, ATTR_DATE_CAM_MODEL), out attDateValue))
                    {
                        CamModelGenerateUTCDate = attDateValue;
                    }

                }
                return isCAM;
            }
            
            return false;
        }

        #region internal helpers


        /// <summary>
        /// Writes a copy of the original to the temp path and opens that copy, while the original
        /// document keeps its own file name. Any failure is reported and gives null, which
        /// CreateCAMModel treats as a failed run.
        /// </summary>
        SolidEdgePart_VALRETIA.PartDocument SaveActiveDocumentAsTempFile(SolidEdgeFramework_VALRETIA.Application SEApp, SolidEdgePart_VALRETIA.PartDocument oDoc, string TempFileName)
        {
            try
            {
                oDoc.SaveCopyAs(TempFileName);
                return SEApp.Documents.Open(TempFileName) as SolidEdgePart_VALRETIA.PartDocument;
            }
            catch (Exception e)
            {
                Mesg.Show("ErrorFileSave", Common.Messages.ESeverty.Error, "Messages", TempFileName, e.Message);
                return null;
            }
        }

        /// <summary>
        /// Order: hide the planes and fit the view, set properties, move a part copy to synchronous
        /// mode when required, then write CAM values with tolerances removed. The model is tagged
        /// last, so a part is marked as a CAM model only when every earlier step succeeded.
        /// </summary>
        bool DoActionsInPart(SolidEdgePart_VALRETIA.PartDocument oNewDoc)
        {
            if (CamFileHandler.PrepareNewPart(oNewDoc))
            {
                if (SetProperties(oNewDoc))
                {
                    bool syncMode = false;
                    if (this.ModelConfig.GenerateMode == EModelGenerateMode.GenerateFromPartCopy)
                    {
                        // After this call ForceDriving is passed as true, so each acted-on
                        // dimension is made driving before its value is set.
                        ModeModelToSync(oNewDoc);
                        syncMode = true;
                    }

                    if (SetCamDimensions(oNewDoc, RemoveAllFormulas, true, true, syncMode))
                    {
                        SetCAMModelAttributes(oNewDoc, true, ModelConfig);
                        return true;
                    }
                    return false;
                }
                return false;
            }
            this.Mesg.Show("Prepare of CAM file failed");
            return false;
        }


        /// <summary>
        /// Converts the first feature of the first model, taken as the copied part, from ordered to
        /// synchronous mode. The arrays start empty and are passed by reference for
        /// MoveToSynchronous to fill. Returns true when the move reported no processed dependents,
        /// and false when it reported some or the feature was not in ordered mode.
        /// </summary>
        bool ModeModelToSync(SolidEdgePart_VALRETIA.PartDocument CamDoc)
        {
            SolidEdgePart_VALRETIA.CopiedPart moveToPart = (SolidEdgePart_VALRETIA.CopiedPart)CamDoc.Models.Item(1).Features.Item(1);
            if (moveToPart != null)
            {
                if (moveToPart.ModelingModeType == ModelingModeConstants.seModelingModeOrdered)
                {
                    double cancelValue = 0;
                    bool checkProfCoplanar = true;
                    bool checkLastDimensionRule = true;
                    System.Array movedDependents = System.Array.CreateInstance(typeof(string), 0);
                    System.Array missDependents = System.Array.CreateInstance(typeof(string), 0);
                    int numMovedDependents = 0;
                    int numProcessedDependents = 0;
                    CamDoc.MoveToSynchronous(moveToPart, checkProfCoplanar, checkLastDimensionRule, ref numMovedDependents, ref movedDependents, ref numProcessedDependents, ref missDependents, ref cancelValue);
                    return !(numProcessedDependents > 0);
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Works in two passes: an optional cleanup of every dimension in the part, then value
        /// writing for each collected action. A failure on one dimension is reported and recorded
        /// but never stops a loop, and the result is true only when no step failed.
        /// </summary>
        bool SetCamDimensions(SolidEdgePart_VALRETIA.PartDocument PartDoc, bool RemoveFormulas, bool RemoveTolerances, bool SetCamValues, bool ForceDriving)
        {
            bool Err = false;
            VariableList ls = null;
            Variables vars = PartDoc.Variables as Variables;

            if (RemoveTolerances | RemoveFormulas)
            {
                // Query with "*" returns all variables, and OfType keeps only the dimensions, so
                // plain user variables are skipped.
                ls = vars.Query("*") as VariableList;
                foreach (Dim d in ls.OfType<Dim>())
                {
                    // Pumps the Windows Forms message loop on each dimension so the UI keeps
                    // responding while a large part is processed.
                    System.Windows.Forms.Application.DoEvents();
                    try
                    {
                        if (RemoveTolerances) // remove tolerances and labels/display types from dimension
                        {
                            // Switches off limit-and-fit tolerances, sets the display to nominal
                            // and empties the tolerance texts and hole class, so the part shows
                            // bare values. Trailing zeros are turned on through the dimension's
                            // style.
                            d.UseStandardLimitAndFitTolerance = false;
                            d.DisplayType = DimDispTypeConstants.igDimDisplayTypeNominal;
                            d.PrimaryLowerTolerance = string.Empty;
                            d.PrimaryUpperTolerance = string.Empty;
                            d.PrimaryToleranceSymbol = string.Empty;
                            d.HoleClassString = string.Empty;
                            d.Style.PrimaryTrailingZeros = true;
                        }
                        if (RemoveFormulas && !String.IsNullOrEmpty(d.Formula))
                        {
                            d.Formula = "";
                        }
                        // Releases each dimension's COM reference inside the loop. When an
                        // exception is thrown earlier in the same try block, this release is
                        // skipped for that dimension.
                        VALRETIA.SolidEdge.Basic.SolidEdgeHelper.ReleaseCOM(d);
                    }
                    catch
                    {
                        Err |= true;
                    }
                }
            }

            Dim dim;
            foreach (CamDimAction DimAct in DimActions)
            {
                // Actions with noCalc, and actions without a nominal value, are skipped silently
                // and do not count as errors.
                if (DimAct.CalculationOption != ToolOptionValues.ETypeOfCalculation.noCalc)
                {
                    if (DimAct.DimensionHasNominalValue)
                    {
                        // Hole dimensions are changed through their hole feature by
                        // PartHoles.SetHoleDimension. The dimension is then looked up by name only
                        // to record its attribute.
                        if (DimAct.IsHoleDim)
                        {
                            if (PartHoles.SetHoleDimension(DimAct, PartDoc, true))
                            {
                                dim = vars.Translate(DimAct.DimName) as Dim;
                                if (dim != null)
                                {
                                    DimAct.WriteDimensionAttribute(dim, false);
                                }
                                else
                                {
                                    Mesg.Show("DimensionNotFound", Common.Messages.ESeverty.Error, "Messages", DimAct.DimName);
                                    Err |= true;
                                }
                            }
                            else
                            {
                                Mesg.Show("HoleNotFound", Common.Messages.ESeverty.Error, "Messages", DimAct.DimName);
                                Err |= true;
                            }
                        }
                        else
                        {
                            // A query by name may return several variables; the first match is
                            // used.
                            ls = vars.Query(DimAct.DimName) as VariableList;
                            if (ls.Count > 0)
                            {
                                dim = (Dim)ls.Item(1);
                                // With SetCamValues false the dimension's value is left alone and
                                // only the attribute is written, with the true flag.
                                if (SetCamValues)
                                {
                                    // Only a driving dimension accepts a new value. When forced,
                                    // the dimension is made driving first; otherwise a driven
                                    // dimension is reported as not changed.
                                    if (ForceDriving)
                                    {
                                        dim.Constraint = true;
                                    }
                                    if (dim.Constraint)
                                    {
                                        try
                                        {
                                            // Value, comment and attribute are set in this order.
                                            // If setting the value throws, that dimension gets
                                            // neither the comment nor the attribute, and the error
                                            // message shows the intended value.
                                            dim.Value = DimAct.CalculatedValue;
                                            dim.SetComment("CAM Modeler: set to " + DimAct.CalculationOption.ToString());
                                            DimAct.WriteDimensionAttribute(dim, false);
                                        }
                                        catch (Exception)
                                        {
                                            Mesg.Show("DimensionNotChanged", Common.Messages.ESeverty.Error, "Messages", DimAct.DimName + "=" + DimAct.CalculatedValue.ToString());
                                            Err |= true;
                                        }
                                    }
                                    else
                                    {
                                        Mesg.Show("DimensionNotChanged", Common.Messages.ESeverty.Error, "Messages", DimAct.DimName);
                                        Err |= true;
                                    }
                                }
                                else
                                {
                                    DimAct.WriteDimensionAttribute(dim, true);
                                }
                            }
                            else
                            {
                                Mesg.Show("DimensionNotFound", Common.Messages.ESeverty.Error, "Messages", DimAct.DimName);
                                Err |= true;
                            }
                        }
                    }
                }
            }
            return !Err;
        }

        /// <summary>
        /// Counterpart of SetCamDimensions for dimensions with a stored CAM attribute. Holes go
        /// back through SetHoleDimension with false, and other dimensions get DimNominalValue and
        /// an empty comment, which removes the note written by SetCamDimensions. ClearAttribute
        /// chooses between removing and rewriting the attribute.
        /// </summary>
        bool SetNominalDimensions(PartDocument PartDoc, DimDictionay Dims, bool ClearAttribute)
        {
            bool Err = false;
            Dim dim;
            VariableList ls = null;
            Variables vars = PartDoc.Variables as Variables;
            foreach (SEComputedDimTolInfo seComp in Dims.Values)
            {
                if (seComp.HasCamAttribute)
                {
                    if (seComp.DimCamAction.IsHoleDim)
                    {
                        if (PartHoles.SetHoleDimension(seComp.DimCamAction, PartDoc, false))
                        {
                            dim = vars.Translate(seComp.DimCamAction.DimName) as Dim;
                            if (dim != null)
                            {
                                if (ClearAttribute)
                                {
                                    seComp.DimCamAction.ClearDimensionAttribute(dim, true);
                                }
                                else
                                {
                                    seComp.DimCamAction.WriteDimensionAttribute(dim, true);
                                }
                            }
                            else
                            {
                                Mesg.Show("DimensionNotFound", Common.Messages.ESeverty.Error, "Messages", seComp.DimCamAction.DimName);
                                Err |= true;
                            }
                        }
                        else
                        {
                            Mesg.Show("HoleNotFound", Common.Messages.ESeverty.Error, "Messages", seComp.DimCamAction.DimName);
                            Err |= true;
                        }
                    }
                    else
                    {
                        // The lookup uses SystemName, while the message for a missing dimension
                        // shows Name.
                        ls = vars.Query(seComp.DimInfo.SystemName) as VariableList;
                        if (ls.Count > 0)
                        {
                            dim = (Dim)ls.Item(1);
                            dim.Value = seComp.DimCamAction.DimNominalValue;
                            if (ClearAttribute)
                            {
                                seComp.DimCamAction.ClearDimensionAttribute(dim, true);
                            }
                            else
                            {
                                seComp.DimCamAction.WriteDimensionAttribute(dim, true);
                            }
                            dim.SetComment("");
                        }
                        else
                        {
                            Mesg.Show("DimensionNotFound", Common.Messages.ESeverty.Error, "Messages", seComp.DimInfo.Name);
                            Err |= true;
                        }
                    }
                }
            }
            return !Err;
        }

        /// <summary>
        /// Writes or clears the CAM calculation attributes of the dimensions
        /// </summary>
        /// <param name="PartDoc">the part document</param>
        /// <param name="Dims">the dimensions to update</param>
        /// <returns>true if all dimensions were found</returns>
        bool SaveDimensionCalculations(PartDocument PartDoc, DimDictionay Dims)
        {
            bool Err = false;
            SolidEdgeFrameworkSupport_VALRETIA.Dimension dim;
            SolidEdgeFramework_VALRETIA.Variables vars = PartDoc.Variables as Variables;

            foreach (SEComputedDimTolInfo seComp in Dims.Values)
            {
                // Handles three cases for CAM-enabled dimensions. A deselected one with a stored
                // attribute loses it, a selected one with noCalc loses it, and a selected one with
                // a calculation gets it written. Deselected dimensions without an attribute, and
                // dimensions not enabled, are untouched.
                if (seComp.IsCAMEnabled)
                {
                    if (!seComp.IsSelected && seComp.HasCamAttribute)
                    {
                        dim = GetDimByName(vars, seComp.DimCamAction.DimName);
                        if (dim != null)
                        {
                            seComp.DimCamAction.ClearDimensionAttribute(dim, true);
                        }
                        else
                        {
                            // The missing dimension has already been reported by GetDimByName;
                            // here it only marks the result as failed.
                            Err |= true;
                        }
                    }
                    else if (seComp.IsSelected)
                    {
                        dim = GetDimByName(vars, seComp.DimCamAction.DimName);
                        if (dim != null)
                        {
                            if (seComp.DimCamAction.CalculationOption == ToolOptionValues.ETypeOfCalculation.noCalc)
                            {
                                seComp.DimCamAction.ClearDimensionAttribute(dim, true);
                            }
                            else
                            {
                                seComp.DimCamAction.WriteDimensionAttribute(dim, true);
                            }
                        }
                        else
                        {
                            Err |= true;
                        }
                    }
                }
            }
            return !Err;
        }


        /// <summary>
        /// Removes the attribute from each dimension that has one, whether or not it is selected or
        /// enabled. The result is true only when all of them were found.
        /// </summary>
        bool ClearDimensionCalculations(PartDocument PartDoc, DimDictionay Dims)
        {
            bool Err = false;
            SolidEdgeFrameworkSupport_VALRETIA.Dimension dim;
            SolidEdgeFramework_VALRETIA.Variables vars = PartDoc.Variables as Variables;
            foreach (SEComputedDimTolInfo seComp in Dims.Values)
            {
                if (seComp.HasCamAttribute)
                {
                    dim = GetDimByName(vars, seComp.DimCamAction.DimName);
                    if (dim != null)
                    {
                        seComp.DimCamAction.ClearDimensionAttribute(dim, true);
                    }
                    else
                    {
                        Err |= true;
                    }
                }
            }
            return !Err;
        }
        /// <summary>
        /// Returns null, after reporting through Mesg, for an unknown name or for a variable that
        /// is not a dimension.
        /// </summary>
        Dim GetDimByName(Variables vars, string dimName)
        {
            Dim dim = vars.Translate(dimName) as Dim;
            if (dim == null)
            {
                Mesg.Show("DimensionNotFound", Common.Messages.ESeverty.Error, "Messages", dimName);
            }
            return dim;
        }
        #endregion

        /// <summary>
        /// Allows handling of export files and output suffixes. 
        /// </summary>
        internal class CamExportFileHandler
        {
            Common.Messages Mesg;
            ModelOptions _ModelConfig;

            /// <summary>
            /// Maps the default calculation type to the summary method used for automatic suffixes:
            /// max, mean and min map directly and noCalc maps to mixed. Any other value, such as
            /// undefined, leaves the property at its default, maximum (0).
            /// </summary>
            public CamExportFileHandler(ModelOptions modelConfig,  Common.Messages messages)
            {
                Mesg = messages;
                if (Mesg == null)
                {
                    Mesg = new Common.Messages();
                }
                _ModelConfig = modelConfig;
                switch (modelConfig.DefaultCalculationType)
                {
                    case ToolOptionValues.ETypeOfCalculation.maxCalc:
                        CalculateSummaryMethod = ECalcSummaryMethod.maximum;
                        break;
                    case ToolOptionValues.ETypeOfCalculation.meanCalc:
                        CalculateSummaryMethod = ECalcSummaryMethod.mean;
                        break;
                    case ToolOptionValues.ETypeOfCalculation.minCalc:
                        CalculateSummaryMethod = ECalcSummaryMethod.minimum;
                        break;
                    case ToolOptionValues.ETypeOfCalculation.noCalc:
                        CalculateSummaryMethod = ECalcSummaryMethod.mixed;
                        break;
                }
            }

            internal string ActivePartFileName { get; private set; }

            /// <summary>
            /// When empty, the target name is derived from the part. When a non-empty value is set
            /// through TargetFileName, it replaces the derived base name.
            /// </summary>
            string _UserDefinedTargetFileName = "";

            internal string TargetPath { get; private set; }

            /// <summary>
            /// Reading gives a freshly computed name, not the assigned value. Assigning only sets
            /// the user-defined base, to which the extension is appended.
            /// </summary>
            internal string TargetFileName 
            {
                get
                {
                    return BuildOutFileName(_ModelConfig);
                }
                set
                {
                    _UserDefinedTargetFileName = value;
                }
            }

            internal string FullTargetFileName
            {
                get
                {
                    // SetTargetPath must have run first: TargetPath stays null until then, and
                    // Path.Combine throws on null.
                    return System.IO.Path.Combine(TargetPath, TargetFileName);
                }
            }

            internal ECalcSummaryMethod CalculateSummaryMethod { get; set; }

            ToolOptionValues.EFileSuffix _SuffixIdx;
            internal ToolOptionValues.EFileSuffix FileSuffixOption
            {
                set
                {
                    // Zusatzinfo is called here only to normalise the index through its ref
                    // parameter; the returned text is dropped and rebuilt on each read of
                    // TargetFileName.
                    ToolOptionValues.EFileSuffix SufIdx = value;
                    Zusatzinfo(ref SufIdx, CustSuffix);
                    // Suffixindex can be changed (e.g. for an unknown suffix option)
                    _SuffixIdx = SufIdx;
                }
                get { return _SuffixIdx; }
            }

            ToolOptionValues.EFileType _OutputFileType;
            internal ToolOptionValues.EFileType OutputFileType
            {
                set
                {
                    if (!Enum.IsDefined(typeof(ToolOptionValues.EFileType), value))
                    {
                        value = ToolOptionValues.EFileType.par; // idx of .par and .psm  (bad coding but works)
                    }
                    _OutputFileType = value;
                }
                get { return _OutputFileType; }
            }

            internal string CustSuffix { get; set; }

            internal string Comment { get; set; }
            internal void SetPartFile(string PartFileName)
            {
                // used to handle the user and output dependent names
                ActivePartFileName = PartFileName;
            }

            /// <summary>
            /// With UserDefined false the directory of ActivePartFileName is used; for example,
            /// C:\Parts\Bracket.par gives C:\Parts. With UserDefined true CustomPath is taken as
            /// given.
            /// </summary>
            internal void SetTargetPath(bool UserDefined, string CustomPath)
            {
                if (!UserDefined) // use the active files path
                {
                    TargetPath = System.IO.Path.GetDirectoryName(this.ActivePartFileName);
                }
                else
                {
                    TargetPath = CustomPath;
                }
            }

            /// <summary>
            /// Clears the way for a run. An existing temp file is deleted without asking, then an
            /// existing target is deleted after a Yes answer. The question is asked only when
            /// AskTargetDelete is set and messages are shown as forms; otherwise the answer stays
            /// Yes and the target is deleted silently. A No answer or any failed delete returns
            /// false.
            /// </summary>
            internal bool PrepareFiles(string TempFilename, bool AskTargetDelete)
            {
                string target = System.IO.Path.Combine(TargetPath, TargetFileName);
                System.Windows.Forms.DialogResult AskFileDeleteResult = System.Windows.Forms.DialogResult.Yes;
                if (System.IO.File.Exists(TempFilename))
                {
                    try
                    {
                        System.IO.File.Delete(TempFilename);
                    }
                    catch (Exception e)
                    {
                        Mesg.Show("ErrorFileDelete", Common.Messages.ESeverty.Error, "Messages", TempFilename, e.Message);
                        return false;
                    }
                }


                if (System.IO.File.Exists(target))
                {
                    if (AskTargetDelete)
                    {
                        if (Mesg.DoMessageForm)
                        {
                            AskFileDeleteResult = Mesg.GetAnswer("AskFileOverwrite", System.Windows.Forms.MessageBoxButtons.YesNo, "Messages", target);
                        }
                    }
                    else
                    {
                        AskFileDeleteResult = System.Windows.Forms.DialogResult.Yes;
                    }
                    if (AskFileDeleteResult == System.Windows.Forms.DialogResult.Yes)
                    {
                        try
                        {
                            System.IO.File.Delete(target);
                        }
                        catch (Exception e)
                        {
                            Mesg.Show("ErrorFileDelete", Common.Messages.ESeverty.Error, "Messages", TargetFileName, e.Message);
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
                return true;
            }

            /// <summary>
            /// The result depends only on OutputFilePath, and the file name is fixed, so every run
            /// with the same path reuses one temp file. An empty path selects the VALRETIA\Temp
            /// folder under application data and creates it when missing.
            /// </summary>
            internal string BuildTempFileName(string OrigFileName, string OutputFilePath)
            {
                string tmpPath;
                // build temp name for transfer
                if (String.IsNullOrEmpty(OutputFilePath))
                {
                    tmpPath = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), @"VALRETIA\Temp");
                    if (!System.IO.Directory.Exists(tmpPath))
                    {
                        System.IO.Directory.CreateDirectory(tmpPath);
                    }
                }
                else
                {
                    tmpPath = OutputFilePath;
                }
                return tmpPath + @"\CAM_Temp.par";
            }

            /// <summary>
            /// Saves the edited copy as the target, closes it and then deletes the temp file. A
            /// failed save closes the document unsaved and is reported with the temp file name. The
            /// result is true only when both the save and the delete succeed.
            /// </summary>
            internal bool SaveCAMPartAndDeleteTmpFile(SolidEdgePart_VALRETIA.PartDocument oNewDoc, string TempFilename)
            {
                try
                {
                    oNewDoc.SaveAs(System.IO.Path.Combine(TargetPath, TargetFileName));
                    oNewDoc.Application.DoIdle();
                    oNewDoc.Close(false);
                    oNewDoc = null;
                    try
                    {
                        System.IO.File.Delete(TempFilename);
                        return true;
                    }
                    catch (Exception e)
                    {
                        Mesg.Show("ErrorFileDelete", Common.Messages.ESeverty.Error, "Messages", TempFilename, e.Message);
                        return false;
                    }
                }
                catch (Exception e)
                {
                    oNewDoc.Close(false);
                    Mesg.Show("ErrorFileDelete", Common.Messages.ESeverty.Error, "Messages", TempFilename, e.Message);
                    return false;
                }
            }

            /// <summary>
            /// Hides every reference plane, counting from 1 as the collection does, then fits the
            /// first window's view. Any exception gives false, and DoActionsInPart then reports
            /// that preparation failed.
            /// </summary>
            internal bool PrepareNewPart(SolidEdgePart_VALRETIA.PartDocument oNewDoc)
            {
                try
                {
                    // hide ref planes
                    for (int i = 1; i <= oNewDoc.RefPlanes.Count; i++)
                    {
                        SolidEdgePart_VALRETIA.RefPlane RefPlane = oNewDoc.RefPlanes.Item(i);
                        RefPlane.Visible = false;
                    }

                    // fit the part to view
                    (oNewDoc.Windows.Item(1) as SolidEdgeFramework_VALRETIA.Window).View.Fit();
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }

            /// <summary>
            /// Builds part base name + "_CAM" + suffix text + extension, or the user-defined base +
            /// extension, and returns an empty name when options or part name are missing. Example:
            /// for C:\Parts\Bracket.par, GetFileName gives Bracket.par, and cutting the 4-character
            /// extension leaves Bracket. With an automatic suffix text of max and an extension
            /// entry of .par, the result is Bracket_CAM_max.par.
            /// </summary>
            private string BuildOutFileName(ModelOptions ModOptions)
            {
                string OutFileName = "";

                if (ModOptions == null || String.IsNullOrEmpty(this.ActivePartFileName))
                {
                    return OutFileName;
                }
                string wCon;
                // The stored option is copied to a local and passed by ref, so building a name
                // never changes the stored suffix option.
                ToolOptionValues.EFileSuffix suffixIndex = this._SuffixIdx;
                string wOut = this.Zusatzinfo(ref suffixIndex, this.CustSuffix);

                // The array is indexed by the enum value, and _OutputFileType keeps the enum's
                // zero value until OutputFileType is assigned.
                string wExt = ModOptions.FileTypeExtensions[(int)this._OutputFileType];
                if (_UserDefinedTargetFileName == "")
                {
                    wCon = System.IO.Path.GetFileName(this.ActivePartFileName);
                    wCon = wCon.Substring(0, wCon.Length - System.IO.Path.GetExtension(this.ActivePartFileName).Length);
                    OutFileName = wCon + "_CAM" + wOut + wExt;
                }
                else
                {
                    OutFileName = _UserDefinedTargetFileName + wExt;
                }

                return OutFileName;
            }


            /// <summary>
            /// Returns the text that follows _CAM in the file name. Auto picks AutoFileSuffixTexts
            /// by CalculateSummaryMethod, UserDefined uses the custom text, and NoSuffix gives
            /// nothing. An unknown option is rewritten to NoSuffix through the ref parameter, which
            /// is how FileSuffixOption normalises its value.
            /// </summary>
            private string Zusatzinfo(ref ToolOptionValues.EFileSuffix SufixIdx, string customText)
            {
                switch (SufixIdx)
                {
                    case ToolOptionValues.EFileSuffix.Auto:
                        {
                            switch (CalculateSummaryMethod)
                            {
                                case ECalcSummaryMethod.maximum:
                                    return "_" + _ModelConfig.AutoFileSuffixTexts[(int)CalculateSummaryMethod];
                                case ECalcSummaryMethod.mean:
                                    return "_" + _ModelConfig.AutoFileSuffixTexts[(int)CalculateSummaryMethod];
                                case ECalcSummaryMethod.minimum:
                                    return "_" + _ModelConfig.AutoFileSuffixTexts[(int)CalculateSummaryMethod];
                                case ECalcSummaryMethod.mixed:
                                    return "_" + _ModelConfig.AutoFileSuffixTexts[(int)CalculateSummaryMethod];
                                default:
                                    return "";
                            }
                        }
                    case ToolOptionValues.EFileSuffix.UserDefined:
                        {
                            // A null or empty custom text still yields a lone underscore, because
                            // concatenation treats null as empty.
                            return "_" + customText;
                        }
                    case ToolOptionValues.EFileSuffix.NoSuffix:
                    {
                        return "";
                    }
                    default:
                    {
                        SufixIdx = ToolOptionValues.EFileSuffix.NoSuffix;  // convert to default
                        return "";
                    }
                }
            }
        }
    }
}
