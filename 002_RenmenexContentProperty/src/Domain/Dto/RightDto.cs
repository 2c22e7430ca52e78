/*
 * One right, given by id, key and name.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class RightDto
    {
        public int Id { get; set; }

        public string RightKey { get; set; }

        public string RightName { get; set; }
    }
}
