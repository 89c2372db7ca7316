/*
 * Limits interactive Revit picks to straight walls that run parallel or opposite to one direction.
 * If constructed with null, the first straight wall accepted sets that direction, so later calls
 * accept only walls aligned with it. References are always rejected.
 */
using System;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Events;

namespace Dimension
{
    public class SelectionFilterWalls : ISelectionFilter
    {
        /// <summary>
        /// Kept across calls: it stays null until the constructor or the first accepted wall sets
        /// it.
        /// </summary>
        XYZ direction = null;

        public SelectionFilterWalls(XYZ direction)
        {
            this.direction = direction;
        }

        public bool AllowElement(Element elem)
        {
            if (direction == null)
            {
                if (elem is Wall)
                {
                    Wall wall = elem as Wall;

                    // Curved walls, such as arcs, give null here and are rejected.
                    Line curve = (wall.Location as LocationCurve).Curve as Line;
                    if (curve == null)
                    {
                        return false;
                    }
                    direction = curve.Direction;
                    return true;
                }
            }
            else
            {
                if (elem is Wall)
                {
                    Wall wall = elem as Wall;

                    Line curve = (wall.Location as LocationCurve).Curve as Line;
                    if (curve == null)
                    {
                        return false;
                    }
                    XYZ myDirection = curve.Direction;
                    // AngleTo returns radians from 0 to π, which are converted to degrees here.
                    double angle = myDirection.AngleTo(direction) * 180 / Math.PI;

                    // Accepts walls within one degree of same or opposite direction: 0.4 or 179.5
                    // passes, 2 fails.
                    if ((angle > 179 && angle < 181) || (angle > -1 && angle < 1))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public bool AllowReference(Reference reference, XYZ position)
        {
            return false;
        }
    }
}
