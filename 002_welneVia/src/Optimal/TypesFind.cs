/*
 * Plain data holder with an integer type id, a size string, a double MaxSize and a family-instance
 * flag.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using System;
using System.Windows.Forms;

namespace Optimal
{
    public class TypesFind
    {
        public int typeID;
        public String size;
        public double MaxSize;
        public bool isFamilyInstance;
    }
}
