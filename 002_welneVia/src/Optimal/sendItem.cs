/*
 * Plain holder of references to one Windows Forms text box and two checked list boxes.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using System.Windows.Forms;

namespace Optimal
{
    public class sendItem
    {
        public TextBox txtUhel;
        public CheckedListBox cbListSystem;
        public CheckedListBox cbListView;
    }
}
