/*
 * Entry point of the command-line tool. It parses and validates the arguments, obtains its own
 * Solid Edge session, checks the version, runs one CAM generation and closes the session again.
 * Failed validation, connection, version check or generation set the exit code to 1, while parse
 * errors are only printed. An already running instance is quit and replaced when it has no
 * documents open, and left alone otherwise, in which case no work is done.
 */
using System;
using System.Collections.Generic;
using CommandLine;
using CommandLine.Text;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;
using VALRETIA.SolidEdge.Basic;
using System.Threading;
using SEApplication = SolidEdgeFramework_VALRETIA.Application;

namespace GenerateCamModel
{
    class Program
    {
        static void Main(string[] args)
        {
            // The work runs only when parsing succeeded; otherwise each parse error is printed by
            // its tag.
            Parser.Default
                .ParseArguments<Arguments>(args)
                .WithParsed<Arguments>(opts => RunOptionsAndReturnExitCode(opts))
                .WithNotParsed<Arguments>(errs => HandleParseError(errs));
        }

        static void RunOptionsAndReturnExitCode(Arguments CliArguments)
        {
            string OptionError;
            string progPath = AppDomain.CurrentDomain.BaseDirectory;
            // ValidateOptions has to run first because it fills TargetPath and TargetFileName,
            // which GenerateCAM and GenerateCamFile read.
            if (CliArguments.ValidateOptions(out OptionError))
            {
                if (CliArguments.Verbose)
                {
                    Console.WriteLine("Verbose mode");
                    Console.WriteLine(@"Input Part         : {0}", CliArguments.PartFile);
                    Console.WriteLine(@"Output Part        : {0}", CliArguments.OutputFile);
                    Console.WriteLine("Start processing...");
                }
                SEApplication SEapp = ConnectToSE(CliArguments);
                if (SEapp != null)
                {
                    if (Check(SEapp))
                    {
                        GenerateCAM cam = new GenerateCAM(SEapp, progPath, AssemblyTitle(),CliArguments);
                        if (!cam.GenerateCamFile(CliArguments.TargetPath, CliArguments.OutputFileTyle))
                        {
                            Environment.ExitCode = 1;
                        }
                        // CloseSE clears SEapp only when it quits Solid Edge, so a non-null
                        // reference here means the session was left running; the exit code is not
                        // changed by this.
                        CloseSE(ref SEapp);
                        if (SEapp != null)
                        {
                            Console.WriteLine("Cannot close Solid Edge!");
                        }
                    }
                    else
                    {
                        Console.WriteLine("This Version of Solid Edge is not supported!");
                        CloseSE(ref SEapp);
                        Environment.ExitCode = 1;
                    }
                }
                else
                {
                    Environment.ExitCode = 1;
                }
            }
            else
            {
                Console.WriteLine(@"Arguments not validated:");
                Console.WriteLine(OptionError);
                // Exit code 1 is set for invalid arguments and whenever no CAM model was created.
                Environment.ExitCode = 1;
            }
        }

        static void HandleParseError(IEnumerable<Error> errs)
        {
            foreach (var err in errs)
            {
                Console.WriteLine(err.Tag.ToString());
            }
        }

        /// <summary>
        /// Cases: if Connect throws or returns null, a new session is started, visible only in
        /// verbose mode. A running instance with no documents is quit and, after a one-second wait,
        /// replaced by a new session. A running instance with documents gives an error and null;
        /// because NewSessionCreated stays true, no session is started and the caller sets exit
        /// code 1.
        /// </summary>
        static SEApplication ConnectToSE(Arguments cliArguments)
        {
            bool NewSessionCreated = false;
            SEApplication SEapp = null;
            try
            {
                SEapp = SolidEdgeHelper.Connect();
            }
            catch
            { }
            if (SEapp != null)
            {
                Console.WriteLine(@"Solid Edge running... trying to STOP");
                SEapp.Visible = true;
                NewSessionCreated = true;
                if (SEapp.Documents.Count == 0)
                {
                    SEapp.Quit();
                    SEapp = null;
                    System.Threading.Thread.Sleep(1000);
                    NewSessionCreated = false;
                }
                else
                {
                    Console.WriteLine("Error: Solid Edge running and documents are opened!");
                    SEapp = null;
                }
            }
            if (!NewSessionCreated && SEapp == null)
            {
                SEapp = SolidEdgeHelper.Start();
                SEapp.Visible = cliArguments.Verbose;
                Console.WriteLine(@"Solid Edge started.");
            }
            return SEapp;
        }

        /// <summary>
        /// Quits only when no documents are open, or when the active document is a part, which is
        /// first closed without saving. In any other case seAppl keeps its value, which the caller
        /// reports.
        /// </summary>
        static void CloseSE(ref SEApplication seAppl)
        {
            if (seAppl.Documents.Count != 0)
            {
                seAppl.Visible = true;
                PartDocument activeDoc = seAppl.ActiveDocument as PartDocument;
                if (activeDoc != null)
                {
                    activeDoc.Close(false);
                    seAppl.Quit();
                    seAppl = null;
                }
            }
            else
            {
                seAppl.Quit();
                seAppl = null;
            }
        }

        internal static bool Check(SEApplication seApp)
        {
            // The major part of the version string must be at most 220, e.g. "220.1" passes and
            // "221.0" fails; a null application fails without parsing.
            return seApp != null && Version.Parse(seApp.Version).Major <= 220;
        }

        public static string AssemblyTitle()
        {
            // Takes the first AssemblyTitleAttribute of this assembly; GenerateCAM uses the title
            // for its NLS instance and as the message caption.
            object[] attributes = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(System.Reflection.AssemblyTitleAttribute), false);
            System.Reflection.AssemblyTitleAttribute titleAttribute = attributes[0] as System.Reflection.AssemblyTitleAttribute;
            return titleAttribute.Title;
        }
    }
}
