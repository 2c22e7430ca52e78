/*
 * Declares four order choices with fixed integer values zero through three.
 */
namespace Renmenex.PublicForms.UI
{
    public enum RenderOrder
    {
        Normal = 0, // Default value
        Reverse = 1,
        Random = 2,
        UserDefined = 3,
    }
}
