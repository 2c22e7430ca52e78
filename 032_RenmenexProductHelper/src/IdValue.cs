/*
 * Pairs an integer Id with a string Value, both set by the constructor.
 */
namespace Renmenex.Product.Helper
{
    public class IdValue
    {
        public int Id;
        public string Value;

        public IdValue(int id, string value)
        {
            Id = id;
            Value = value;
        }
    }
}
