/*
 * Holds one branch connection found on a curve: its point, the fitting and the far connector.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.UI;
using WelneVia;

namespace DuctSplitter
{
    public class Joins
    {
        public XYZ point;
        public Element el;
        public Element duct;
        public Connector c;
    }
}
