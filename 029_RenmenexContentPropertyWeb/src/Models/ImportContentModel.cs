namespace Renmenex.ContentProperty.Web.Models
{
    /// <summary>
    /// Model of the partial view Partial/ImportContent (the CSV import dialog).
    /// </summary>
    public class ImportContentModel
    {
    }
}
