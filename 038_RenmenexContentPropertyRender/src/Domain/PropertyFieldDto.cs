namespace Renmenex.ContentProperty.Render.Domain{public class PropertyFieldDto{public int Id { get; set; }public string FieldName { get; set; }public FieldKey FieldKey { get; set; }}}
