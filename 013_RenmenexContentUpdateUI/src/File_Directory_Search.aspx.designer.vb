Option Strict On
Option Explicit On

Partial Public Class FileDirectorySearch
    
    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    
    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''idColection-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents idColection As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    
    '''<summary>
    '''retreivePath-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents retreivePath As Global.System.Web.UI.WebControls.HiddenField
    
    '''<summary>
    '''Span1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents Span1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''Span2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents Span2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''chkReplace-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents chkReplace As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    
    '''<summary>
    '''Label1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Span3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents Span3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''MaskTabbar1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents MaskTabbar1 As Global.Renmenex.ContentUpdate.UI.EditorControls.TabBar
    
    '''<summary>
    '''lblMessage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''FileNDirectorySearchLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents FileNDirectorySearchLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblFileName-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblFileName As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtFileNameSearch-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents txtFileNameSearch As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lblDirName-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblDirName As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtDirNameSearch-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents txtDirNameSearch As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''btnSearch-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''actionTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents actionTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblChooseAction-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblChooseAction As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''actionDropdown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents actionDropdown As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''lblSource-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblSource As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''FileUpload-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents FileUpload As Global.System.Web.UI.HtmlControls.HtmlInputFile
    
    '''<summary>
    '''btnBrowse-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents btnBrowse As Global.System.Web.UI.HtmlControls.HtmlInputButton
    
    '''<summary>
    '''chkOption-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents chkOption As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    
    '''<summary>
    '''lblChkOption-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblChkOption As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblNewName-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblNewName As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtNewName-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents txtNewName As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lblExtension-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblExtension As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblTargetLevel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents lblTargetLevel As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''targetDropdown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents targetDropdown As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''btnApply-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents btnApply As Global.System.Web.UI.HtmlControls.HtmlInputSubmit
    
    '''<summary>
    '''selectAllTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents selectAllTitle As Global.System.Web.UI.HtmlControls.HtmlAnchor
    
    '''<summary>
    '''selectOneTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents selectOneTitle As Global.System.Web.UI.HtmlControls.HtmlAnchor
    
    '''<summary>
    '''searchResultTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents searchResultTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''countTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents countTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''grdFileDirectorySearch-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Um sie zu modifizieren, verschieben Sie die Deklaration von der Designerdatei in die Codebehinddatei.
    '''</remarks>
    Protected WithEvents grdFileDirectorySearch As Global.System.Web.UI.WebControls.GridView
End Class
