/*
 * Holds the per-model settings of the CAM model tool: dimension selection, calculation type,
 * rounding, output type, path and file suffix. It also holds localized texts for suffixes and
 * dimension errors. InitFromGlobal copies a global options object in and then replaces invalid
 * values, and InitLocalizedArrays swaps the built-in texts for NLS translations. GenerateMode has
 * to be set before InitFromGlobal because it changes one copied value. ToXML and FromXML
 * round-trip the public settings through XmlSerializer.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Xml.Serialization;
using VALRETIA.ToolsBase;
using VALRETIA.Framework.Text;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.SETool_CamModeler
{
    public class ModelOptions : IToolOptions<ModelOptions>
    {

        /// <summary>
        /// These localized texts stay null until InitLocalizedArrays runs.
        /// </summary>
        internal Dictionary<DimStatusConstants, string> DimStatusLocalTexts;
        internal string DimToleranceErrorText1;
        internal string DimToleranceErrorText2;
        internal string DimHoleError1;
        internal string DimHoleError2;
                
        /// <summary>
        /// Browsable(false) hides a property from a property grid; only the CamMod-category
        /// properties below are shown there, under their DisplayName.
        /// </summary>
        [Browsable(false)]
        internal CamModelGenerator.EModelGenerateMode GenerateMode { get; set; }

        [Browsable(false)]
        public ToolOptionValues.EDimSelectOption DimensionSelectOption { get; set; }

        [Browsable(false)]
        public bool ProcessSynchDimensions { get; set; }

        [Browsable(false)]
        public ToolOptionValues.ETypeOfCalculation DefaultCalculationType { get; set; }

        [Browsable(false)]
        public int RoundLinToDecimals { get; set; }

        [Browsable(false)]
        public int RoundAngToDecimals { get; set; }

        [Browsable(false)]
        public ToolOptionValues.EFileType OutFileType { get; set; }

        [Browsable(false)]
        public bool UserDefinedPath { get; set; }

        [Category("CamMod")]
        [DisplayName("TargetPath")]
        public string OutFilePath { get; set; }

        [Category("CamMod")]
        [DisplayName("SuffixMethod")]
        public ToolOptionValues.EFileSuffix SuffixMethod
        {
            get { return suffixMethod; }
            set { suffixMethod = value; }
        }

        [Category("CamMod")]
        [DisplayName("UserSuffixText")]
        public string SuffixText
        {
            get { return _SuffixText; }
            set { _SuffixText = value; }
        }

        [Category("CamMod")]
        [DisplayName("Comment")]
        public string Comment
        {
            get { return comment; }
            set { comment = value; }
        }
        /// <summary>
        /// Indices 0 to 3 hold the max, mean, min and mixed suffix texts, matching the SfxMax,
        /// SfxMean, SfxMin and SfxMix keys written by InitLocalizedArrays.
        /// </summary>
        internal string[] AutoFileSuffixTexts = new string[4] { "Höchstmaß", "Mittenmaß", "Mindestmaß", "Mix" };
        /// <summary>
        /// Parallel arrays: index i of the names and of the extensions describes the same format,
        /// with 11 entries each in the order of the generate option's help text.
        /// </summary>
        internal string[] FileTypeNames = new string[] { "Part", "Parasolid", "JT", "XGL", "ACIS", "Catia V 4", "Catia V 5", "IGES", "STEP", "STL", "XML" };
        internal string[] FileTypeExtensions = new string[] { ".par", ".x_t", ".jt", ".xgl", ".sat", ".model", ".catpart", ".igs", ".stp", ".stl", ".plmxml" };

        ToolOptionValues.EFileSuffix suffixMethod;
        string _SuffixText = string.Empty;
        string comment = string.Empty;

        public ModelOptions()
        {
        }

        [Browsable(false)]
        public bool IsGlobal
        {
            get { return false; }
        }

        private static bool GlobalOptions
        {
            get { return false; }
        }

        /// <summary>
        /// MemberwiseClone copies fields only, so the copy shares the arrays and the dictionary
        /// with this instance; changing an element of AutoFileSuffixTexts through one instance
        /// changes it for the other.
        /// </summary>
        public ModelOptions ShallowCopy()
        {
            return (ModelOptions)this.MemberwiseClone();
        }

        /// <summary>
        /// XmlSerializer writes only public read/write members, so GenerateMode, the internal texts
        /// and the get-only IsGlobal are left out.
        /// </summary>
        public string ToXML()
        {
            XmlSerializer serializer = new XmlSerializer(typeof(ModelOptions));
            StringWriter strWriter = new StringWriter();
            serializer.Serialize(strWriter, this);
            strWriter.Close();
            return strWriter.ToString();
        }

        /// <summary>
        /// Leaves this instance unchanged and returns a new one; an empty string gives an object
        /// with default values.
        /// </summary>
        public ModelOptions FromXML(string serialString)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(ModelOptions));
            ModelOptions nom;
            if (serialString == "")
            {
                nom = new ModelOptions();
            }
            else
            {
                StringReader sr = new StringReader(serialString);
                nom = serializer.Deserialize(sr) as ModelOptions;
                sr.Close();
            }
            return nom;
        }
        
        internal void InitFromGlobal(ToolGlobalOptions1 GOpt)
        {
            // Values are copied as they are, and ValidateValues at the end replaces any that are
            // out of range.
            DimensionSelectOption = GOpt.DimToleranceSelectOption;
            DefaultCalculationType = GOpt.DefaultCalculationType;
            if (!string.IsNullOrEmpty(GOpt.OutFilePath))
            {
                OutFilePath = GOpt.OutFilePath; //User may change
            }
            UserDefinedPath = GOpt.UserDefinedPath;
            OutFileType = GOpt.OutFileType;
            ProcessSynchDimensions = GOpt.ProcessSynchDimensions;
            // For part-copy models, synch dimensions are processed whatever the global setting
            // says.
            if (GenerateMode == CamModelGenerator.EModelGenerateMode.GenerateFromPartCopy)
            {
                ProcessSynchDimensions = true;
            }
            RoundLinToDecimals = GOpt.RoundLinearToDecimals;
            RoundAngToDecimals = GOpt.RoundAngularToDecimals;
            ValidateValues();
        }

        /// <summary>
        /// Fallbacks: undefined enum values become SelectDimsWithClassAndTol, meanCalc and par.
        /// Linear decimals outside 0 to 8 become 4, and angular decimals outside 0 to 4 become 2.
        /// For example, 9 linear decimals become 4, while 8 stays.
        /// </summary>
        private void ValidateValues()
        {
          if (!Enum.IsDefined(typeof(ToolOptionValues.EDimSelectOption), DimensionSelectOption))
            {
                DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol;
            }
            if (!Enum.IsDefined(typeof(ToolOptionValues.ETypeOfCalculation), DefaultCalculationType))
            {
                DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.meanCalc;
            }
            if (!Enum.IsDefined(typeof(ToolOptionValues.EFileType), OutFileType))
            {
                OutFileType = ToolOptionValues.EFileType.par;
            }
            if (RoundLinToDecimals < 0 || RoundLinToDecimals > 8)
            {
                RoundLinToDecimals = 4;
            }
            if (RoundAngToDecimals < 0 || RoundAngToDecimals > 4)
            {
                RoundAngToDecimals = 2;
            }
        }

        /// <summary>
        /// Overwrites the suffix array elements in place but builds a new dictionary. A shallow
        /// copy taken earlier therefore sees the new suffix texts but keeps the old dictionary.
        /// </summary>
        internal void InitLocalizedArrays(NLS toolNls)
        {
            AutoFileSuffixTexts[0] = toolNls.NLTranslate("FileSuffix", "SfxMax");
            AutoFileSuffixTexts[1] = toolNls.NLTranslate("FileSuffix", "SfxMean");
            AutoFileSuffixTexts[2] = toolNls.NLTranslate("FileSuffix", "SfxMin");
            AutoFileSuffixTexts[3] = toolNls.NLTranslate("FileSuffix", "SfxMix");

            DimStatusLocalTexts = new Dictionary<DimStatusConstants, string>();
            // The variable, on-end and over-run statuses map to empty text; only the invalid and
            // detached statuses get an error text.
            DimStatusLocalTexts.Add(DimStatusConstants.seDimStatusVariable, "");
            DimStatusLocalTexts.Add(DimStatusConstants.seDimStatusOnEnd, "");
            DimStatusLocalTexts.Add(DimStatusConstants.seDimStatusOverRun, "");
            DimStatusLocalTexts.Add(DimStatusConstants.seDimStatusInvalid, toolNls.NLTranslate("Dialog", "DimError"));
            DimStatusLocalTexts.Add(DimStatusConstants.seDimStatusDetached, toolNls.NLTranslate("Dialog", "DimErrorDetached"));
            DimStatusLocalTexts.Add(DimStatusConstants.seDimStatusOnEndDetached, toolNls.NLTranslate("Dialog", "DimErrorOnEndDetached"));
            DimToleranceErrorText1 = toolNls.NLTranslate("Dialog", "DimErrorTolerance");
            DimToleranceErrorText2 = toolNls.NLTranslate("Dialog", "DimErrorFormulaNotSupported");
            DimHoleError1 = toolNls.NLTranslate("Dialog", "DimErrorHole", "{0}");
            DimHoleError2 = toolNls.NLTranslate("Dialog", "DimErrorHoleData", "{0}");
        }
    }
}
