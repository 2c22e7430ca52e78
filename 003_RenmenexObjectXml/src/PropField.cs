/*
 * Maps property field names to fixed integer codes, and default(PropField) is Caption because
 * Caption holds 0.
 */
namespace Renmenex.ObjectXml
{
    public enum PropField
    {
        Caption = 0,
        Value = 1,
        Rows = 2,
        Cols = 3,
        Path = 4,
        Wysiwyg = 5,
        Template = 14,
        Filename = 20,
        OpenInCUNavi = 21,
        Target = 22,
        Height = 23,
        Width = 24,
        TemplatePath = 25,
        LHeight = 26,
        LWidth = 27,
        Intern = 32,
        Description = 34,
        Format = 37,
        Navigable = 39,
        Options = 40,
        Legend = 44,
        ContainerType = 46,
        PageLibraryID = 48,
        Deletable = 53,
        /// <summary>
        /// Codes jump above 100 from here; every member has an explicit value, so inserting a
        /// member anywhere leaves existing codes unchanged.
        /// </summary>
        ContentPropertyId = 150,
        PartManageable = 364,
        ContentPropertySelectionDefID = 370,
        UsePDFBrowser = 399
    }
}
