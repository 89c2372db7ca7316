using Autodesk.Revit.DB;

namespace PodlahyvMistnosti
{
	/// <summary>
	/// Directions and points for a section view across a floor outline.
	/// </summary>
	static class XYZMath
	{
		/// <summary>
		/// The average of the curves' start points.
		/// </summary>
		public static XYZ FindMiddlePoint(CurveArray curveArray)
		{
			XYZ sum = XYZ.Zero;
			foreach (Curve curve in curveArray)
				sum = sum.Add(curve.GetEndPoint(0));
			return sum.Divide(curveArray.Size);
		}

		/// <summary>
		/// Horizontal, square to the first curve, so the section looks along the floor's edge.
		/// </summary>
		public static XYZ FindFloorViewDirection(CurveArray curveArray)
		{
			Curve first = curveArray.get_Item(0);
			XYZ along = first.GetEndPoint(1).Subtract(first.GetEndPoint(0));
			return XYZ.BasisZ.CrossProduct(along).Normalize();
		}

		public static XYZ FindRightDirection(XYZ viewDirection)
		{
			return FindUpDirection(viewDirection).CrossProduct(viewDirection);
		}

		public static XYZ FindUpDirection(XYZ viewDirection)
		{
			return XYZ.BasisZ;
		}
	}
}
