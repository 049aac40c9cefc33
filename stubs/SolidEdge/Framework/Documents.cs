// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System.Collections.Generic;
using System.Linq;

namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>
    /// The open documents; Open reads a part file of the stand-in's format.
    /// </summary>
    public class Documents
    {
        readonly Application App;
        readonly List<object> OpenDocs = new List<object>();

        internal Documents(Application application)
        {
            App = application;
        }

        public int Count { get { return OpenDocs.Count; } }

        public object Open(string fileName)
        {
            object doc = PartFile.Read(App, fileName);
            OpenDocs.Add(doc);
            App.ActiveDocument = doc;
            return doc;
        }

        internal void Activate(object doc)
        {
            App.ActiveDocument = doc;
        }

        internal void Remove(object doc)
        {
            OpenDocs.Remove(doc);
            if (App.ActiveDocument == doc)
            {
                App.ActiveDocument = OpenDocs.LastOrDefault();
            }
        }

        internal void CloseAll()
        {
            OpenDocs.Clear();
            App.ActiveDocument = null;
        }
    }
}
