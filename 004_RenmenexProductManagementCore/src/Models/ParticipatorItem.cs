/*
 * An empty model class with no members and no data.
 */
namespace Renmenex.ProductManagement.Core.Models
{
    public class ParticipatorItem
    {
    }
}
