/*
 * Plain data holder with an integer ElementID, a size string, an IzolaceID integer and a double.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using System.Windows.Forms;

namespace Optimal
{
    public class SavedValuesDuct
    {
        public int ElementID;
        public string size;
        public int IzolaceID;
        public double Tloustka;
    }
}
