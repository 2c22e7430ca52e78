Option Strict On
Option Explicit On

Partial Public Class XMLLibrary

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    
    '''<summary>
    '''TitleLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''TabLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabLabel As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''ModulStandardLibraryLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ModulStandardLibraryLiteral As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''ModulStandardXMLLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ModulStandardXMLLiteral As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''ModulErweitertLibraryLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ModulErweitertLibraryLiteral As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''ModulErweitertXMLLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ModulErweitertXMLLiteral As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''ProjectLibraryLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ProjectLibraryLiteral As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''ProjectXMLLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ProjectXMLLiteral As Global.System.Web.UI.WebControls.Literal

    Private designerPlaceholderDeclaration As Object

    '''<summary>
    '''ContainerInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ContainerInfo As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ModulLibraryLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ModulLibraryLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ModulXMLLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ModulXMLLiteral As Global.System.Web.UI.WebControls.Literal
End Class
