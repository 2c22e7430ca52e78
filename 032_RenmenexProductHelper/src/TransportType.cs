/*
 * Three transport kinds with explicit values 0, 1 and 2; Economy, being 0, is what an unset
 * TransportType holds.
 */
namespace Renmenex.Product.Helper
{
    public enum TransportType
    {
        Economy = 0,
        Bulk = 1,
        Truck = 2
    }
}
