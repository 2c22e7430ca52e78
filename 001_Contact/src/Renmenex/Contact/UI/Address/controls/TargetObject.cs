namespace Renmenex.Contact.UI.Address.controls
{
    /// <summary>
    /// CU object class ids of the objects whose categories category.aspx edits:
    /// a newsletter (23) and the newsletter template folder it lies in (22).
    /// </summary>
    public enum TargetObject
    {
        NewsletterFolder = 22,
        Newsletter = 23
    }
}
