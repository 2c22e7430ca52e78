/*
 * Named specification value with its type; Product.GetSpecificationById finds these by Id and
 * returns Value.
 */
namespace Renmenex.ProductManagement.Core
{
    public class Specification : BaseModel
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public string SpecificationType { get; set; }
        public int SpecificationTypeId { get; set; }
    }
}
