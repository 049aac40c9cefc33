/*
 * Holds the command-line options the parser fills in and checks them against the file system
 * before any work starts. ValidateOptions also derives TargetPath and TargetFileName from the
 * output option, so it must run before those fields are read. The output type comes from the
 * separate generate option, not from the output file's extension.
 */
using System.IO;
using CommandLine;


namespace GenerateCamModel
{
    class Arguments
    {
        [Option('f', "file", Required = true, HelpText = "Part with tolerances")]
        public string PartFile { get; set; }

        [Option('o', "output", Required = true, HelpText = "Output CAM model file")]
        public string OutputFile { get; set; }

        [Option('g', "generate", Required = false, Default = "par",
            HelpText = "Generate file format (par, x_t, jt, xgl, sat, model, catpart, igs, stp, stl, plmxml)")]
        public string OutputFileTyle { get; set; }


        [Option('v', "verbose", Default = false, HelpText = "Prints all messages to standard output.")]
        public bool Verbose { get; set; }


        /// <summary>
        /// Both checks always run and append to OptError, so one call can report a missing input
        /// file and a missing output directory together. An empty PartFile skips the existence
        /// test.
        /// </summary>
        public bool ValidateOptions(out string OptError)
        {
            bool allOK = true;
            OptError = "";
            if (!string.IsNullOrEmpty(PartFile) && !File.Exists(PartFile))
            {
                OptError += string.Format("Input PAR file not found '{0}'", PartFile);
                allOK = false;
            }
            if (!string.IsNullOrEmpty(OutputFile))
            {
                // Example: OutputFile "out\cam.stp" gives TargetPath as the full path of "out" and
                // TargetFileName "cam", so the ".stp" is dropped here.
                TargetPath = Path.GetDirectoryName(Path.GetFullPath(OutputFile));
                TargetFileName = Path.GetFileNameWithoutExtension(OutputFile);
                if (string.IsNullOrEmpty(TargetPath) || string.IsNullOrEmpty(TargetFileName)
                    || !Directory.Exists(TargetPath))

                {
                    OptError += string.Format("Output directory not found '{0}'", OutputFile);
                    allOK = false;
                }
            }
            return allOK;
        }

        public string TargetFileName;
        public string TargetPath = "";
    }
}
