/*
 * Drives one CAM model run against an open Solid Edge application. The constructor opens the part,
 * picks the generate mode and builds the generator, and GenerateCamFile then reads the part's
 * dimensions and asks the generator to create the model. ParDoc, the option objects and
 * CamModelGen are set by the constructor and used by GenerateCamFile. During setup the Messages
 * object is replaced with one that carries translations, so keyed messages shown later come out
 * translated.
 */
using System;
using System.Windows.Forms;
using VALRETIA.Common;
using VALRETIA.Framework.Text;
using VALRETIA.SolidEdge.Basic;
using VALRETIA.SETool_CamModeler;
using SE = SolidEdgeFramework_VALRETIA;
using SEInteropApp = SolidEdgeFramework_VALRETIA.Application;
using SEPartDoc = SolidEdgePart_VALRETIA.PartDocument;

namespace GenerateCamModel
{
    class GenerateCAM
    {
        Messages msg;
        CamModelGenerator CamModelGen;

        String ProgPath;
        String ProgTitle;
        String NominalPart;

        ModelOptions MOpts;
        ToolGlobalOptions1 GOpts;
        ToolPrivateOptions POpts;

        SEInteropApp SEApp;
        SEPartDoc ParDoc;

        private GenerateCAM()
        { }

        public GenerateCAM(SEInteropApp seApplication, string progPath, string progTitle, Arguments args)
        {
            ProgPath = progPath;
            ProgTitle = progTitle;
            NominalPart = args.PartFile;
            msg = new Messages();
            msg.DoMessageConsole = true;
            msg.VerboseMode = args.Verbose;
            SEApp = seApplication;
            // With no application or an unopenable part, CamModelGen stays null and
            // GenerateCamFile then returns false.
            if (SEApp != null)
            {
                GOpts = new ToolGlobalOptions1();
                POpts = new ToolPrivateOptions();
                MOpts = new ModelOptions();
                msg.Show(string.Format("Open File: {0}", args.PartFile));
                ParDoc = OpenPartFile(SEApp, args.PartFile);
                if (ParDoc != null)
                {
                    // The mode is decided before SetupModelGenerator because InitFromGlobal reads
                    // MOpts.GenerateMode and forces ProcessSynchDimensions on for part-copy
                    // models.
                    MOpts.GenerateMode = CamModelGenerator.EModelGenerateMode.GenerateNewModelFile;
                    if (CamModelGenerator.IsPartCopyModel(ParDoc))
                    {
                        MOpts.GenerateMode = CamModelGenerator.EModelGenerateMode.GenerateFromPartCopy;
                    }
                    msg.Show(string.Format("Generate mode = {0}",MOpts.GenerateMode.ToString()));
                    CamModelGen = SetupModelGenerator(progPath, args.PartFile,  args.Verbose);
                    // The file name comes from Arguments.ValidateOptions, and the target directory
                    // is handed over later through GenerateCamFile.
                    CamModelGen.CamFileHandler.TargetFileName = args.TargetFileName;
                }
                else
                {
                    msg.Show(string.Format("Cannot open part file: {0}", args.PartFile), Messages.ESeverty.Error);
                }
            }
        }

        /// <summary>
        /// Generate the CAM model
        /// camFile: targetpath (file or directory)
        /// </summary>
        public bool GenerateCamFile(string camFile, string outFileType)
        {
            // True only when the CAM model was created and saved.
            bool allOK = false;

            if (CamModelGen != null)
            {
                msg.Show("Start model generator.");
                ToolOptionValues.EFileType outFileTypeVal;
                try
                {
                    // The text is lower-cased, so "STP" matches the same member as "stp". Text
                    // that names no member leaves outFileTypeVal at the enum's default value.
                    Enum.TryParse<ToolOptionValues.EFileType>(outFileType.ToLower(), out outFileTypeVal);
                }
                catch
                {
                    outFileTypeVal = ToolOptionValues.EFileType.par;
                }
                CamModelGen.CamFileHandler.OutputFileType = outFileTypeVal;
                // camFile is the directory that Program passes from Arguments.TargetPath.
                CamModelGen.CamFileHandler.SetTargetPath(true, camFile);
                msg.Show("CAM file: " + CamModelGen.CamFileHandler.FullTargetFileName);
                DimDictionay Dimensions = new DimDictionay(POpts, MOpts);
                Dimensions.ReadPartDims(ParDoc, CamModelGen.GetCAMModelAttributes(ParDoc));
                // Any invalid dimension ends the run before actions are filled, so the result
                // stays false.
                if (Dimensions.DimensionErrorsFound)
                {
                    // The text is a key looked up in the "Messages" chapter, which works because
                    // SetupModelGenerator gave msg an NLS instance.
                    msg.Show("ErrorInvalidDimensions", Messages.ESeverty.Error, "Messages");
                }
                else
                {
                    // The selection option from MOpts decides which dimensions become actions.
                    // CreateCAMModel is only called when at least one action remains; otherwise a
                    // warning is shown and the result stays false.
                    Dimensions.SetFilter(MOpts.DimensionSelectOption);
                    CamModelGen.FillActions(Dimensions);
                    msg.Show("Total dimensions          = " + Dimensions.Count.ToString());
                    msg.Show("Changing Dimension        = " + CamModelGen.DimActions.Count.ToString());
                    msg.Show("Dimensions with tolerance = " + Dimensions.DimsWithToleranceCount.ToString());
                    msg.Show("Dimensions with class     = " + Dimensions.DimsWithClassCount.ToString());
                    msg.Show("Dimensions with formula   = " + Dimensions.DimsDrivingWithFormulaCount.ToString());

                    if (CamModelGen.DimActions.Count > 0)
                    {
                        msg.Show("process");
                        allOK = CamModelGen.CreateCAMModel(SEApp);
                    }
                    else
                    {
                        msg.Show("NoDimensionsSelected", Messages.ESeverty.Warning, "Messages");
                    }
                }
                msg.Show("End model generator.");
            }
            return allOK;
        }

        /// <summary>
        /// Builds an NLS for language "EN" from appPath and replaces the constructor's plain
        /// Messages with a translating one. It then copies the global options into MOpts and
        /// localizes its texts before the generator receives MOpts and msg.
        /// </summary>
        internal CamModelGenerator SetupModelGenerator(string appPath, string partFileName, bool verbose)

        {
            NLS nls = new NLS(ProgTitle, "EN", appPath);
            msg = new Messages(nls);
            msg.MessageCaption = ProgTitle;
            msg.DoMessageConsole = true;
            msg.VerboseMode = verbose;
            msg.Show("Setup model generator.");
            MOpts.InitFromGlobal(GOpts);
            MOpts.InitLocalizedArrays(nls);

            return new CamModelGenerator(MOpts, partFileName, msg);
        }

        /// <summary>
        /// Any exception from Open is swallowed, and a document that is not a part document also
        /// yields null through the as cast, so callers only test for null.
        /// </summary>
        private SEPartDoc OpenPartFile(SEInteropApp seApp, string fileName)
        {
            SEPartDoc document = null;

            try
            {
                document = seApp.Documents.Open(fileName) as SEPartDoc;
            }
            catch
            {}
            return document;
        }
    }
}
