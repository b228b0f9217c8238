// Stands in for the host's API (Autodesk.Revit.UI, .UI.Selection, .UI.Events): the command interface, the
// data the host hands a command, the selection, and the dialog-box event arguments.
using System;
using System.Collections.Generic;
using Autodesk.Revit.DB;

namespace Autodesk.Revit.UI
{
    public enum Result { Failed = -1, Succeeded = 0, Cancelled = 1 }

    public interface IExternalCommand
    {
        Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements);
    }

    public partial class ExternalCommandData
    {
        public ExternalCommandData(UIApplication application) { Application = application; }
        public UIApplication Application { get; private set; }
    }

    public partial class UIApplication
    {
        public UIApplication(ApplicationServices.Application application) { Application = application; }
        public UIDocument ActiveUIDocument { get; set; }
        public ApplicationServices.Application Application { get; private set; }
    }

    public partial class UIDocument
    {
        public UIDocument(Document document) { Document = document; Selection = new Selection.Selection(); }
        public Document Document { get; private set; }
        public Selection.Selection Selection { get; private set; }
    }
}

namespace Autodesk.Revit.UI.Selection
{
    // The ids the host marks as selected.
    public partial class Selection
    {
        private List<ElementId> ids = new List<ElementId>();
        internal Selection() { }
        public ICollection<ElementId> GetElementIds() { return new List<ElementId>(ids); }
        public void SetElementIds(ICollection<ElementId> elementIds) { ids = new List<ElementId>(elementIds); }
    }
}

namespace Autodesk.Revit.UI.Events
{
    public partial class RevitAPIEventArgs : EventArgs { }
    public partial class RevitAPIPreEventArgs : RevitAPIEventArgs { }

    // A dialog about to show: its help id, and the result a handler gives in place of the user.
    public partial class DialogBoxShowingEventArgs : RevitAPIPreEventArgs
    {
        public DialogBoxShowingEventArgs(int helpId) { HelpId = helpId; }
        public int HelpId { get; private set; }
        public int Result { get; private set; }
        public bool OverrideResult(int resultCode) { Result = resultCode; return true; }
    }
}
