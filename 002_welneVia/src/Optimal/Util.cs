namespace Optimal
{
    /// <summary>
    /// Tolerances for the geometry in this folder.
    /// </summary>
    static class Util
    {
        /// <summary>
        /// Distance (internal units, feet) under which a point counts as lying on a plane.
        /// </summary>
        public const double TolPointOnPlane = 1.0e-9;
    }
}
