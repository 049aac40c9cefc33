// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System;
using System.Linq;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgePart_VALRETIA
{
    /// <summary>
    /// A part read from and written to a file of the stand-in's format (see README.md).
    /// </summary>
    public class PartDocument
    {
        internal readonly Variables PartVariables = new Variables();
        internal readonly PropertySets PartProperties = new PropertySets();

        internal PartDocument(Application application, string fullName)
        {
            Application = application;
            FullName = fullName;
            Windows.Items.Add(new Window());
        }

        public string FullName { get; private set; }
        public Application Application { get; }
        public object Variables { get { return PartVariables; } }
        public object Properties { get { return PartProperties; } }
        public Models Models { get; } = new Models();
        public ItemCollection<ProfileSet> ProfileSets { get; } = new ItemCollection<ProfileSet>();
        public ItemCollection<RefPlane> RefPlanes { get; } = new ItemCollection<RefPlane>();
        public ItemCollection<Window> Windows { get; } = new ItemCollection<Window>();
        public ModelingModeConstants ModelingMode { get; set; }

        /// <summary>
        /// The edgebar lists the reference planes, then the features of the models.
        /// </summary>
        public ItemCollection<object> DesignEdgebarFeatures
        {
            get
            {
                ItemCollection<object> features = new ItemCollection<object>();
                features.Items.AddRange(RefPlanes.Items);
                features.Items.AddRange(Models.Items.SelectMany(m => m.Features.Items));
                return features;
            }
        }

        public void Activate()
        {
            Application.Documents.Activate(this);
        }

        public void SaveAs(string fileName)
        {
            PartFile.Write(this, fileName);
            FullName = fileName;
        }

        public void SaveCopyAs(string fileName)
        {
            PartFile.Write(this, fileName);
        }

        public void Close(bool saveChanges = false)
        {
            if (saveChanges)
            {
                PartFile.Write(this, FullName);
            }
            Application.Documents.Remove(this);
        }

        /// <summary>
        /// Moves an ordered feature, and with it the part, to synchronous modelling.
        /// </summary>
        public void MoveToSynchronous(object feature, bool checkProfileCoplanar, bool checkLastDimensionRule,
            ref int numberOfMovedDependents, ref Array movedDependents, ref int numberOfProcessedDependents,
            ref Array missingDependents, ref double cancelValue)
        {
            ((CopiedPart)feature).ModelingModeType = ModelingModeConstants.seModelingModeSynchronous;
            ModelingMode = ModelingModeConstants.seModelingModeSynchronous;
            numberOfMovedDependents = 0;
            numberOfProcessedDependents = 0;
        }
    }
}
