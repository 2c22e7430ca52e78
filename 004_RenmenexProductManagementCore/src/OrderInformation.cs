/*
 * Order information entry tied to a product by BaseProductId, with an Active flag, Position, name
 * and description.
 */
namespace Renmenex.ProductManagement.Core
{
    public class OrderInformation : BaseModel
    {
        public int BaseProductId { get; set; }
        public bool Active { get; set; }
        public int Position { get; set; }

        public string Name { get; set; }
        public string Description { get; set; }
    }
}
