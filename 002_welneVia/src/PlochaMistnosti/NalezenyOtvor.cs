using Autodesk.Revit.DB;

namespace PlochaMistnosti
{
    /// <summary>
    /// An opening (niche) found in a wall around the room: p1 and p4 are its jambs on the room
    /// face, p2 and p3 the same points pushed back by its depth; plocha is its area in m².
    /// </summary>
    public class NalezenyOtvor
    {
        public ElementId otvorElementID;
        public XYZ p1;
        public XYZ p2;
        public XYZ p3;
        public XYZ p4;
        public double plocha;
        public double distanceStart;
    }

    /// <summary>
    /// A point inside an opening where the search for its jambs starts, and the opening's element.
    /// </summary>
    public class OpenStartPoint
    {
        public XYZ starPoint;
        public ElementId otvorElementID;
    }
}
