Partial Public Class fileupload
    Inherits Global.System.Web.UI.Page

    '''<summary>
    '''MussTagsListAll Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MussTagsListAll As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MussTagsTitle Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MussTagsTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''MussTagsList Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MussTagsList As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MussRepeater Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MussRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''TagsListAll Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsListAll As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TagsTitle Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TagsList Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsList As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TagsRepeater Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TagsRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''newTag Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents newTag As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewTagBox Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewTagBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NewTagButton Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewTagButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''LastTagRemovedPopUp Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagRemovedPopUp As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LastTagPopUpTitle Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagPopUpTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnLastTagPopUpTitle Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnLastTagPopUpTitle As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''LastTagQuestion Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagQuestion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LastTagOKButton Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LastTagOKButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteViewVvw Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteViewVvw As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''updDeleteView Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents updDeleteView As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lblDelCategory Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDelCategory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDelCategory Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDelFileName Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDelFileName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDelFileName Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDelFileName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drpDelType Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDelSize Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDelSize As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDelSize Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelSize As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDelDate Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDelDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDelFromDate Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelFromDate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drpDelToDate Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDelToDate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnDelSearch Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDelSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pagDelete Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pagDelete As Global.Renmenex.ContentUpdate.UI.FilePaginator

    '''<summary>
    '''repDelList Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repDelList As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''DeleteDiv Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeletePopUpClose Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeletePopUpClose As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''DeleteLabel Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeleteQuestionLabel Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteQuestionLabel As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DeleteOKButton Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DeleteOKButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CancelDeleteButton Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CancelDeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''hdSelectedFileNameInDeleteTab Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdSelectedFileNameInDeleteTab As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ResultInfo Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ResultInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ResultTextLiteral Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ResultTextLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ResultValueLiteral Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ResultValueLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DocumentGrid Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DocumentGrid As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''DisableViewVvw Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DisableViewVvw As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''updDisableView Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents updDisableView As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''lblDisCategory Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisCategory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDisCategory Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDisFileName Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisFileName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtDisFileName Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDisFileName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''drpDisType Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDisSize Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisSize As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDisSize Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisSize As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblDisDate Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpDisFromDate Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisFromDate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''drpDisToDate Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drpDisToDate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnDisSearch Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pagDisable Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pagDisable As Global.Renmenex.ContentUpdate.UI.FilePaginator

    '''<summary>
    '''repDisList Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents repDisList As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''hdSelectedFileNameInDisableTab Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdSelectedFileNameInDisableTab As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ResultInfoDisable Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ResultInfoDisable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ResultTextLiteralDisable Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ResultTextLiteralDisable As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ResultValueLiteralDisable Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ResultValueLiteralDisable As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DocumentGridDisable Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DocumentGridDisable As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''EnableDisableDiv Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EnableDisableDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''EnableDisablePopUpClose Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EnableDisablePopUpClose As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''EnableDisableLabel Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EnableDisableLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''EnableDisableQuestionLabel Control
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EnableDisableQuestionLabel As Global.System.Web.UI.WebControls.Literal

End Class
