/*
 * Gives every object a NotNull extension, callable even on a null reference.
 */
namespace RaldeRio
{
    public static class Extensions
    {
        public static bool NotNull(this object obj)
        {
            return obj != null;
        }
    }
}
