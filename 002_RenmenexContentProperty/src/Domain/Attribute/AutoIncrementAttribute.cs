/*
 * Empty marker attribute; the entity classes here put it on their [Key] property.
 */
namespace Renmenex.ContentProperty.Domain.Attribute
{
    public class AutoIncrementAttribute : System.Attribute { }
}
