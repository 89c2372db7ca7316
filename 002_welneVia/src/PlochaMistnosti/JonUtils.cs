using System.Collections.Generic;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;

namespace PlochaMistnosti
{
    static class JonUtils
    {
        /// <summary>
        /// Tells whether the line, taken at height z, reaches the room. point is where it first
        /// crosses the room's boundary, or its start or end when the line lies inside the room.
        /// </summary>
        public static bool IntersectRoom(Room room, Line line, out XYZ point, double z, Document document)
        {
            XYZ start = new XYZ(line.GetEndPoint(0).X, line.GetEndPoint(0).Y, z);
            XYZ end = new XYZ(line.GetEndPoint(1).X, line.GetEndPoint(1).Y, z);
            point = null;
            if (room.IsPointInRoom(start))
            {
                point = start;
                return true;
            }

            Line probe = Line.CreateBound(start, end);
            foreach (IList<BoundarySegment> loop in room.GetBoundarySegments(new SpatialElementBoundaryOptions()))
            {
                foreach (BoundarySegment segment in loop)
                {
                    Curve curve = segment.Curve.CreateTransformed(Transform.CreateTranslation(new XYZ(0, 0, z - segment.Curve.GetEndPoint(0).Z)));
                    IntersectionResultArray results;
                    if (probe.Intersect(curve, out results) != SetComparisonResult.Overlap || results == null)
                        continue;
                    foreach (IntersectionResult result in results)
                    {
                        if (point == null || start.DistanceTo(result.XYZPoint) < start.DistanceTo(point))
                            point = result.XYZPoint;
                    }
                }
            }

            if (point == null && room.IsPointInRoom(end))
                point = end;
            return point != null;
        }
    }
}
