// Stands in for the host's API (Autodesk.Revit.DB): a member that SyvaVex's update import
// (modImport.UpDateDataToRevitApplication) calls beyond those listed in revit-api-used.txt.
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public partial class Document
    {
        // Takes the given elements out of the document and returns the ids it removed.
        public ICollection<ElementId> Delete(ICollection<ElementId> elementIds)
        {
            var removed = new List<ElementId>();
            foreach (ElementId id in elementIds.Where(i => !ReferenceEquals(i, null)).ToList())
            {
                Element e;
                if (!byId.TryGetValue(id.IntegerValue, out e)) continue;
                byId.Remove(id.IntegerValue);
                elements.Remove(e);
                removed.Add(id);
            }
            return removed;
        }
    }
}
