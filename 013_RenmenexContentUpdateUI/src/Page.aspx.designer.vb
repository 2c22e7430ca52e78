Partial Public Class PageEditor

    '''<summary>
    '''btnDeleteColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDeleteColumn As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ObjectSetAddColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ObjectSetAddColumn As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''AddColumnPopupTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AddColumnPopupTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FieldCaptionlabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FieldCaptionlabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FieldCaptionBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FieldCaptionBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''FieldTypelabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FieldTypelabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FieldTypeDropdown control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FieldTypeDropdown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnSaveAddedColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSaveAddedColumn As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnCancelAddColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancelAddColumn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlCopyNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCopyNewsletter As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''hedCopyNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hedCopyNewsletter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblCopyNewsletterName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCopyNewsletterName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtCopyNewsletterName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCopyNewsletterName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnMakeCopyNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMakeCopyNewsletter As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCacelCopyNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCacelCopyNewsletter As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlDeleteNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlDeleteNewsletter As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblDeleteNewsletterConfirm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDeleteNewsletterConfirm As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnConfirmDeleteNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnConfirmDeleteNewsletter As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancelDeleteNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancelDeleteNewsletter As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlNewsletterDeleteResult control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNewsletterDeleteResult As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblNewsletterActionMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewsletterActionMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnCloseNewsletterMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCloseNewsletterMessage As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlExistedUrlRewrite control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlExistedUrlRewrite As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblExistedUrlRewriteMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblExistedUrlRewriteMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnCloseUrlRewriteMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCloseUrlRewriteMessage As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''hedPreviewNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hedPreviewNewsletter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblShowNoContent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShowNoContent As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblShowAllContent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShowAllContent As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblShowWithCriteria control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShowWithCriteria As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RepeaterListOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RepeaterListOptions As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''btnPreviewNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPreviewNewsletter As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnTextPreviewNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnTextPreviewNewsletter As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCacelPreviewNewsletter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCacelPreviewNewsletter As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''VotesDeletePanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VotesDeletePanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblDeleteVotesText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDeleteVotesText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnDeleteAgendaItemVotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDeleteAgendaItemVotes As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnDeleteVotingPageVotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDeleteVotingPageVotes As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancelDeleteVoting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancelDeleteVoting As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ClientScriptLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ClientScriptLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litJavascript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litJavascript As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''BlogClientScript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BlogClientScript As Global.System.Web.UI.WebControls.Literal
End Class
