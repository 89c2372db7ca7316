using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;

namespace Dimension
{
    /// <summary>
    /// Gathers the references DimensionWalls dimensions for one wall, by rays cast along the wall
    /// on the side of the picked point.
    /// </summary>
    static class DimensionWall
    {
        // 10 mm in feet: how far inside (or outside) the wall face the rays run.
        private const double faceGap = 10 / 304.8;

        /// <summary>
        /// Appends the wall's two ends to base1Reference (overall string), its ends and opening
        /// jambs to cross1Reference (openings string), its ends and the faces of the walls joined on
        /// the picked side to cross2Reference (walls string), and its doors and windows with their
        /// location points to the dictionaries. YaxisDirection becomes the wall normal toward pb1 and
        /// wall1Line the wall face on that side.
        /// </summary>
        public static void getWallRef(Wall wall, XYZ pb1, ref ReferenceArray base1Reference, ref ReferenceArray cross1Reference, ref ReferenceArray cross2Reference, ref Dictionary<FamilyInstance, XYZ> fiWindow1Reference, ref Dictionary<FamilyInstance, XYZ> fiDoor1Reference, ref XYZ YaxisDirection, ref Line wall1Line, Document document)
        {
            Line line = (wall.Location as LocationCurve).Curve as Line;
            XYZ direction = line.Direction;
            XYZ normal = new XYZ(-direction.Y, direction.X, 0);
            if (normal.DotProduct(pb1.Subtract(line.GetEndPoint(0))) < 0)
                normal = normal.Negate();
            YaxisDirection = normal;

            XYZ face = normal.Multiply(wall.Width / 2);
            wall1Line = Line.CreateBound(line.GetEndPoint(0).Add(face), line.GetEndPoint(1).Add(face));

            foreach (ElementId id in wall.FindInserts(true, false, false, false))
            {
                FamilyInstance fi = document.GetElement(id) as FamilyInstance;
                if (fi == null)
                    continue;
                XYZ point = (fi.Location as LocationPoint).Point;
                if (fi.Category.Id.IntegerValue == (int)BuiltInCategory.OST_Doors)
                    fiDoor1Reference[fi] = point;
                else if (fi.Category.Id.IntegerValue == (int)BuiltInCategory.OST_Windows)
                    fiWindow1Reference[fi] = point;
            }

            View3D view3D = new FilteredElementCollector(document).OfClass(typeof(View3D)).Cast<View3D>().First(v => !v.IsTemplate);
            ReferenceIntersector intersector = new ReferenceIntersector(view3D);
            XYZ origin = line.GetEndPoint(0).Subtract(direction);

            // The rays run in the plane of the picked point, where the dimension lines lie.
            XYZ inside = origin.Add(face).Subtract(normal.Multiply(faceGap));
            List<Reference> own = intersector.Find(new XYZ(inside.X, inside.Y, pb1.Z), direction)
                .Where(h => h.GetReference().ElementId == wall.Id).OrderBy(h => h.Proximity)
                .Select(h => h.GetReference()).ToList();
            if (own.Count > 0)
            {
                base1Reference.Append(own.First());
                base1Reference.Append(own.Last());
                cross2Reference.Append(own.First());
                cross2Reference.Append(own.Last());
                foreach (Reference r in own)
                    cross1Reference.Append(r);
            }

            // Walls joined on the picked side are crossed just outside the face, along the wall.
            XYZ outside = origin.Add(face).Add(normal.Multiply(faceGap));
            foreach (ReferenceWithContext hit in intersector.Find(new XYZ(outside.X, outside.Y, pb1.Z), direction).OrderBy(h => h.Proximity))
            {
                if (hit.Proximity > line.Length + 1)
                    break;
                if (document.GetElement(hit.GetReference()) is Wall)
                    cross2Reference.Append(hit.GetReference());
            }
        }
    }
}
