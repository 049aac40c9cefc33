// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>
    /// The application object; CreateObject("SolidEdge.Application") finds it by its ProgId.
    /// </summary>
    [ProgId("SolidEdge.Application")]
    public class Application
    {
        public Application()
        {
            Documents = new Documents(this);
        }

        public string Version { get { return "219.00.00.114"; } }
        public bool Visible { get; set; }
        public bool DisplayAlerts { get; set; } = true;
        public Documents Documents { get; }
        public object ActiveDocument { get; internal set; }

        public DocumentTypeConstants ActiveDocumentType
        {
            get
            {
                return ActiveDocument is SolidEdgeDraft_VALRETIA.DraftDocument
                    ? DocumentTypeConstants.igDraftDocument : DocumentTypeConstants.igPartDocument;
            }
        }

        public void DoIdle()
        {
        }

        public void Quit()
        {
            Documents.CloseAll();
        }

        /// <summary>
        /// The classification file is the fit-class table shipped beside this assembly.
        /// </summary>
        public void GetGlobalParameter(ApplicationGlobalConstants parameter, ref object value)
        {
            if (parameter == ApplicationGlobalConstants.seApplicationGlobalClassificationFile)
            {
                value = Path.Combine(Path.GetDirectoryName(new Uri(typeof(Application).Assembly.CodeBase).LocalPath), "FitClasses.txt");
            }
        }
    }
}
