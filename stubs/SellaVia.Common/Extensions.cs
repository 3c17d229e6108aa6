// Stand-in for the maker's SellaVia framework (not available): the object extension GARSARIX uses.
namespace SellaVia.Common.Extensions
{
    public static class ObjectExtensions
    {
        public static bool IsNotNull(this object value)
        {
            return value != null;
        }
    }
}
