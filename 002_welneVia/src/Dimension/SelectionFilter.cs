using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Dimension
{
    /// <summary>
    /// Filters the first pick to a straight wall, whose direction SelectionFilterWalls then holds
    /// the other walls to.
    /// </summary>
    public class SelectionFilter : ISelectionFilter
    {
        public bool AllowElement(Element elem)
        {
            Wall wall = elem as Wall;
            return wall != null && (wall.Location as LocationCurve).Curve is Line;
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return false;
        }
    }
}
