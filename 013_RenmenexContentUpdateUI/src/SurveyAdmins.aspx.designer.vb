Option Strict On
Option Explicit On


Partial Public Class SurveyAdmins

    '''<summary>
    '''CaptionLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CaptionLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CampaignLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CampaignLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''CampaignDropDown control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CampaignDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''VisibleCheckBoxList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VisibleCheckBoxList As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''PageOrderLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageOrderLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CaptionTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CaptionTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''EndUrlTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EndUrlTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button
End Class
