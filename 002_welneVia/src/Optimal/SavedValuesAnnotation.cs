/*
 * Plain data holder with two integer ids and a double named Vzdalenost.
 */
namespace Optimal
{
    public class SavedValuesAnnotation
    {
        public int ElementID;
        public int AnnotationID;
        public double Vzdalenost;
    }
}
