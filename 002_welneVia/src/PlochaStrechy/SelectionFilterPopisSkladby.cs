/*
 * Lets interactive selection pick only roof elements (RoofBase and its subclasses) and refuses
 * every reference, so faces and edges can't be picked.
 */
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace PlochaStrechy
{
    public class SelectionFilterPopisSkladby : ISelectionFilter
    {
        public bool AllowElement(Autodesk.Revit.DB.Element elem)
        {
            if (elem is Autodesk.Revit.DB.RoofBase)
            {
                return true;
            }
            else return false;
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return false;
        }
    }
}
