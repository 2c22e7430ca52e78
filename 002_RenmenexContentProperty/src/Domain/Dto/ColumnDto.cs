/*
 * Describes one column by display name, database name and primary-key flag.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ColumnDto
    {
        public string Name { get; set; }
        public string DbName { get; set; }
        public bool IsPrimaryKey { get; set; }
    }
}
