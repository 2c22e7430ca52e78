Option Strict On
Option Explicit On


Partial Public Class CodeGen

    '''<summary>
    '''FormCategories control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FormCategories As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TitleLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LanguageLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LanguageLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LanguageDropDown control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LanguageDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ScriptLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ScriptCheckbox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptCheckbox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CodeTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CodeTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TemplateLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TemplateLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TemplateTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TemplateTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TemplateButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TemplateButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''WriteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents WriteButton As Global.System.Web.UI.WebControls.Button
End Class
