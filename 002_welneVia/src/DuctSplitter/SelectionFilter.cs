/*
 * Three Revit selection filters decide which elements a user may pick. All three reject every
 * reference, so only whole elements can be selected. The first allows ducts and pipes. The second
 * also allows family instances of one category. The third allows only the element ids given to its
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.UI.Selection;

namespace DuctSplitter
{
    public class SelectionFilter : ISelectionFilter 
    {
        public bool AllowElement(Element elem)
        {
            if (elem is Duct || elem is Pipe)
            {
                return (true);
            }
            else return (false);
            
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return (false);
        }
    }

    public class SelectionFilter2 : ISelectionFilter
    {
        public bool AllowElement(Element elem)
        {
            if (elem is Duct || elem is Pipe || elem is FamilyInstance)
            {
                if (elem is FamilyInstance)
                {
                    FamilyInstance inst = elem as FamilyInstance;
                    // Only this one built-in category id is accepted among family instances. Every
                    // other family instance is refused.
                    if (inst.Category.Id.IntegerValue == -2008013)
                    {
                        return (true);
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return (true);
                }
            }
            else return (false);

        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return (false);
        }
    }

    public class SelectionFilterIds : ISelectionFilter
    {
        /// <summary>
        /// The list is held as given, not copied. Each AllowElement call searches it linearly.
        /// </summary>
        private List<ElementId> allowedId;

        public SelectionFilterIds(List<ElementId> allowedId)
        {
            this.allowedId = allowedId;
        }

        public bool AllowElement(Element elem)
        {
            if (allowedId.Contains(elem.Id))
            {
                return (true);
            }
            else return (false);

        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return (false);
        }
    }
}
