/*
 * Exercises the CAM modeler end to end and piece by piece. Some tests run the GenerateCamModel
 * program's entry point with command-line arguments, capture its console output and exit code, and
 * open the written model in Solid Edge to check dimension values. Others build dimension infos,
 * filters and file names directly. Several tests change process-wide state (Console.Out,
 * Environment.ExitCode and the static tolerance settings), which is why parallel runs are switched
 * off for the assembly.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;
using VALRETIA.Common;
using VALRETIA.Framework.Text;
using VALRETIA.PartExtractor;
using VALRETIA.SETool_CamModeler;
using Xunit;
using Forms = System.Windows.Forms;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace VALRETIA.Tests
{
    public class GenerateCamModelTests
    {
        /// <summary>
        /// Holds the localized text file, FitClasses.txt and the Samples folder that the tests
        /// read.
        /// </summary>
        static readonly string BaseDir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Samples = Path.Combine(BaseDir, "Samples");

        /// <summary>
        /// Console.Out is put back in finally, so a throwing entry point does not leave later tests
        /// writing into this StringWriter.
        /// </summary>
        static string RunMain(params string[] args)
        {
            TextWriter console = Console.Out;
            StringWriter output = new StringWriter();
            Console.SetOut(output);
            try
            {
                // The string array is wrapped in an object array because Invoke spreads the outer
                // array over the parameters, and Main takes one string[].
                Assembly.Load("GenerateCamModel").EntryPoint.Invoke(null, new object[] { args });
            }
            finally
            {
                Console.SetOut(console);
            }
            return output.ToString();
        }

        static string NewDirectory()
        {
            // A fresh GUID-named folder per call keeps the outputs of different tests and runs
            // apart.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        static PartDocument Open(string fileName)
        {
            return (PartDocument)new SolidEdgeFramework_VALRETIA.Application().Documents.Open(fileName);
        }

        static Dimension Dim(PartDocument doc, string name)
        {
            // Translate finds the variable by name; the cast throws when the variable is not a
            // dimension.
            return (Dimension)((Variables)doc.Variables).Translate(name);
        }

        static ModelOptions Options()
        {
            ModelOptions options = new ModelOptions();
            options.InitFromGlobal(new ToolGlobalOptions1());
            // Texts come from GenerateCamModel_EN.xml beside the tests; when that file is missing,
            // NLS returns keys instead of texts.
            options.InitLocalizedArrays(new NLS("GenerateCamModel", "EN", BaseDir));
            return options;
        }

        static SEComputedDimTolInfo Computed(Dimension dim)
        {
            // The statics are set before construction because ReadTolerance reads them in the
            // SEDimInfo constructor; unit processing puts tolerances in metres or radians so
            // UpdateCamAction can add them to values.
            SEDimToleranceInfo.ProcessUnitTolerances = true;
            SEDimToleranceInfo.SEClassesFile = Path.Combine(BaseDir, "FitClasses.txt");
            return new SEComputedDimTolInfo(dim, Options());
        }

        [Fact]
        public void Main_WritesTheCamModelWithTheMeanValues()
        {
            string dir = NewDirectory();
            string output = RunMain("-f", Path.Combine(Samples, "Shaft.par"), "-o", Path.Combine(dir, "ShaftCAM.par"), "-v");

            // Assert.True is used here so the whole console output appears in the failure message.
            Assert.True(output.Contains("Dimensions with tolerance = 4"), output);
            Assert.Contains("Changing Dimension        = 4", output);
            Assert.Equal(0, Environment.ExitCode);
            PartDocument cam = Open(Path.Combine(dir, "ShaftCAM.par"));
            // The precision argument compares both values rounded to 12 decimals, which absorbs
            // floating-point noise in metres.
            Assert.Equal(0.050025, Dim(cam, "Length").Value, 12);
            Assert.Equal(0.0199895, Dim(cam, "Diameter").Value, 12);
            Assert.Equal(45.25 * Math.PI / 180, Dim(cam, "Angle").Value, 12);
            Assert.Equal(0.08, Dim(cam, "Total").Value, 12);
            // A formula and a tolerance text are expected empty in the written model.
            Assert.Equal("", Dim(cam, "Height").Formula);
            Assert.Equal("", Dim(cam, "Length").PrimaryUpperTolerance);
            Assert.Equal(0.01001, ((HoleData)cam.Models.Item(1).Holes.Item(1).HoleData).HoleDiameter, 12);
        }

        [Fact]
        public void Main_RefusesMissingFilesAndAPartThatCannotBeOpenedWithExitCodeOne()
        {
            string dir = NewDirectory();
            // Both arguments fail at once, and the expected output lists each problem.
            string output = RunMain("-f", "missing.par", "-o", Path.Combine(dir, "none", "out.par"));

            Assert.Contains("Arguments not validated", output);
            Assert.Contains("Input PAR file not found", output);
            Assert.Contains("Output directory not found", output);
            Assert.Equal(1, Environment.ExitCode);
            // Environment.ExitCode is process-wide, so it is reset before the next run and the
            // next test.
            Environment.ExitCode = 0;

            // A text file with the .par extension exists but cannot be opened as a part.
            File.WriteAllText(Path.Combine(dir, "Broken.par"), "not a part");
            output = RunMain("-f", Path.Combine(dir, "Broken.par"), "-o", Path.Combine(dir, "BrokenCAM.par"));

            Assert.Contains("(Error):: Cannot open part file", output);
            Assert.Equal(1, Environment.ExitCode);
            Environment.ExitCode = 0;
        }

        [Fact]
        public void CreateCAMModel_SwitchesAlertsBackOnWhenAPartActionThrows()
        {
            ModelOptions options = Options();
            options.GenerateMode = CamModelGenerator.EModelGenerateMode.GenerateFromPartCopy;
            string part = Path.Combine(Samples, "Shaft.par");
            CamModelGenerator generator = new CamModelGenerator(options, part, null);
            generator.CamFileHandler.SetTargetPath(true, NewDirectory());
            SolidEdgeFramework_VALRETIA.Application app = new SolidEdgeFramework_VALRETIA.Application();
            app.Documents.Open(part);

            // The part is already open in app when CreateCAMModel throws; the check is that
            // DisplayAlerts was switched back on despite the exception.
            Assert.Throws<InvalidCastException>(() => generator.CreateCAMModel(app));
            Assert.True(app.DisplayAlerts);
        }

        [Fact]
        public void GetAnswer_KeepsTheButtonTheUserClickedWhenTheConsoleAlsoPrints()
        {
            Messages messages = new Messages { DoMessageForm = true, DoMessageConsole = true };
            // A Windows Forms timer ticks through the message loop that the modal box runs, so it
            // can click while GetAnswer waits.
            Forms.Timer user = new Forms.Timer { Interval = 100 };
            user.Tick += (sender, e) =>
            {
                foreach (Forms.Form box in Forms.Application.OpenForms.Cast<Forms.Form>().ToList())
                {
                    // Stopping first keeps a later tick from clicking again.
                    user.Stop();
                    box.Controls.OfType<Forms.Button>().Single(button => button.Text == "No").PerformClick();
                }
            };
            user.Start();

            // With console output also on, the answer must still be the clicked No.
            Assert.Equal(Forms.DialogResult.No, messages.GetAnswer("Overwrite?", Forms.MessageBoxButtons.YesNo));
        }

        [Fact]
        public void Main_MovesAPartCopyToSynchronousAndWritesTheChosenType()
        {
            string dir = NewDirectory();
            // -g x_t changes the output type, so the expected file carries .x_t instead of the
            // .par given with -o.
            RunMain("-f", Path.Combine(Samples, "ShaftCopy.par"), "-o", Path.Combine(dir, "CopyCAM.par"), "-g", "x_t");

            PartDocument cam = Open(Path.Combine(dir, "CopyCAM.x_t"));
            Assert.Equal(ModelingModeConstants.seModelingModeSynchronous, cam.ModelingMode);
            // After the move, Length must be driving and hold its mean value.
            Assert.True(Dim(cam, "Length").Constraint);
            Assert.Equal(0.050025, Dim(cam, "Length").Value, 12);
        }

        /// <summary>
        /// Worked: 0.05 m with +0.01234/-0.00567 mm spans 50.01234 to 49.99433 mm; four decimals
        /// give 50.0123, 50.0033 and 49.9943 mm.
        /// </summary>
        [Theory]
        [InlineData(ToolOptionValues.ETypeOfCalculation.maxCalc, 0.0500123)]
        [InlineData(ToolOptionValues.ETypeOfCalculation.meanCalc, 0.0500033)]
        [InlineData(ToolOptionValues.ETypeOfCalculation.minCalc, 0.0499943)]
        [InlineData(ToolOptionValues.ETypeOfCalculation.noCalc, 0.05)]
        public void UpdateCamAction_TakesTheZoneLimitAndRoundsToFourDecimalsOfAMillimetre(ToolOptionValues.ETypeOfCalculation calculation, double expected)
        {
            Dimension dim = new Dimension { Name = "L", Constraint = true, DisplayType = DimDispTypeConstants.igDimDisplayTypeTolerance, PrimaryUpperTolerance = "+0.01234", PrimaryLowerTolerance = "-0.00567" };
            dim.Value = 0.05;
            SEComputedDimTolInfo info = Computed(dim);

            info.UpdateCamAction(calculation, Options());

            Assert.Equal(expected, info.DimCamAction.CalculatedValue, 12);
        }

        [Fact]
        public void UpdateCamAction_RoundsAnAngleToTwoDecimalsOfADegree()
        {
            // 45° with +0.123°/0 has its middle at 45.0615°, which rounds to 45.06°.
            Dimension dim = new Dimension { Constraint = true, DimensionType = DimTypeConstants.igAngularDim, DisplayType = DimDispTypeConstants.igDimDisplayTypeTolerance, PrimaryUpperTolerance = "+0.123", PrimaryLowerTolerance = "0" };
            dim.Value = Math.PI / 4;
            SEComputedDimTolInfo info = Computed(dim);

            info.UpdateCamAction(ToolOptionValues.ETypeOfCalculation.meanCalc, Options());

            Assert.Equal(45.06 * Math.PI / 180, info.DimCamAction.CalculatedValue, 12);
        }

        [Fact]
        public void DimInfo_ReadsAFitClassAtTheTopOfItsRangeAndFlagsWhatCannotBeRead()
        {
            // 18 mm sits at the top of its H7 range, which FindClass includes; the expected 18 µm
            // upper deviation becomes 0.000018 m.
            Dimension fit = new Dimension { Constraint = true, DisplayType = DimDispTypeConstants.igDimDisplayTypeClass, HoleClassString = "H7" };
            fit.Value = 0.018;
            Dimension unknownClass = new Dimension { DisplayType = DimDispTypeConstants.igDimDisplayTypeClass, HoleClassString = "X9" };
            // A comma and a letter fail the invariant-culture parse.
            Dimension badText = new Dimension { DisplayType = DimDispTypeConstants.igDimDisplayTypeTolerance, PrimaryUpperTolerance = "+0,1a", PrimaryLowerTolerance = "0" };

            SEDimInfo info = Computed(fit).DimInfo;

            Assert.True(info.HasClass);
            Assert.Equal(0.000018, info.UpperTolerance, 12);
            Assert.Equal(0.0, info.LowerTolerance, 12);
            Assert.True(Computed(unknownClass).DimInfo.TolError);
            Assert.True(Computed(badText).DimInfo.TolError);
            // A tolerance error alone is enough to disable CAM.
            Assert.False(Computed(badText).IsCAMEnabled);
        }

        [Fact]
        public void SetFilter_SelectsDrivingAndHoleDimensionsWithToleranceOrClass()
        {
            DimDictionay dims = new DimDictionay(new ToolPrivateOptions(), Options());
            dims.ReadPartDims(Open(Path.Combine(Samples, "Shaft.par")), false);

            dims.SetFilter(ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol);
            // OrderBy makes the comparison independent of dictionary order.
            Assert.Equal(new[] { "Angle", "Diameter", "HoleDia", "Length" },
                dims.Values.Where(d => d.IsSelected).Select(d => d.DimInfo.Name).OrderBy(n => n));

            dims.SetFilter(ToolOptionValues.EDimSelectOption.UserDefined);
            // Under UserDefined only dimensions with a CAM attribute count, and none is expected
            // in this sample.
            Assert.DoesNotContain(dims.Values, d => d.IsSelected);
        }

        [Fact]
        public void TargetFileName_FollowsSuffixKindUserNameAndFileType()
        {
            ModelOptions options = Options();
            // One options object is changed between constructions, so each generator's expected
            // name shows that it takes its suffix when built.
            CamModelGenerator auto = new CamModelGenerator(options, "/parts/Shaft.par", null);
            options.SuffixMethod = ToolOptionValues.EFileSuffix.UserDefined;
            options.SuffixText = "Rough";
            CamModelGenerator user = new CamModelGenerator(options, "/parts/Shaft.par", null);
            options.SuffixMethod = ToolOptionValues.EFileSuffix.NoSuffix;
            CamModelGenerator none = new CamModelGenerator(options, "/parts/Shaft.par", null);

            Assert.Equal("Shaft_CAM_Mean.par", auto.CamFileHandler.TargetFileName);
            Assert.Equal("Shaft_CAM_Rough.par", user.CamFileHandler.TargetFileName);
            Assert.Equal("Shaft_CAM.par", none.CamFileHandler.TargetFileName);
            none.CamFileHandler.OutputFileType = ToolOptionValues.EFileType.stp;
            // The extension comes from OutputFileType, not from the assigned name.
            none.CamFileHandler.TargetFileName = "Out";
            Assert.Equal("Out.stp", none.CamFileHandler.TargetFileName);
        }
    }
}
