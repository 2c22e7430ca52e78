Option Strict On
Option Explicit On


Partial Public Class tool_ImageCategoriesManager

    '''<summary>
    '''CategoriesListPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CategoriesListPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''FolderHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FolderHeader As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DirectoriesTreeView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DirectoriesTreeView As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''CategoriesHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CategoriesHeader As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CategoriesList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CategoriesList As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''output control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents output As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ImageListPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageListPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''ImagesHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImagesHeader As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''IconBar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IconBar As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ShowFilterDropDownList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ShowFilterDropDownList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ShowImagesButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ShowImagesButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ImageUploadButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageUploadButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''SelectedImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SelectedImage As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ImageList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageList As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Imagerepeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Imagerepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''SaveButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteButtonPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteButtonPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''DeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteConfirmPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteConfirmPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''DeletePanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeleteTitleLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteTitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeleteCloseImageButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteCloseImageButton As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''DeleteTextLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteTextLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeleteDeleteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteDeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteCancelButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteCancelButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''FtpUpload control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FtpUpload As Global.Renmenex.ContentUpdate.UI.tool_FileFtpUpload
End Class
