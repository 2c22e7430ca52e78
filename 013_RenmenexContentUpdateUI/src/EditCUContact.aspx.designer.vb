Partial Public Class EditCUContact

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents MaskTabbar1 As Global.Renmenex.ContentUpdate.UI.EditorControls.TabBar

    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label

    Protected WithEvents pnlPerson As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents h2InfoLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents lblContactID As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents txtContactID As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblFirstName As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents txtFirstName As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblLastName As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents txtLastName As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblEmail As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.Label

    Protected WithEvents pnlUserData As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents h2UserDataLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents lblActive As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents chkActive As Global.System.Web.UI.WebControls.CheckBox

    Protected WithEvents lblUsername As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents rfvUsername As Global.System.Web.UI.WebControls.RequiredFieldValidator

    Protected WithEvents custUsername As Global.System.Web.UI.WebControls.CustomValidator

    Protected WithEvents txtUsrname As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents lblPassword As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents txtPassW As Global.System.Web.UI.HtmlControls.HtmlInputPassword

    Protected WithEvents lblConfirmPassword As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents custConfirmPassword As Global.System.Web.UI.WebControls.CustomValidator

    Protected WithEvents txtConfirmPassword As Global.System.Web.UI.HtmlControls.HtmlInputPassword

    Protected WithEvents lblUILanguage As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents drpUILanguage As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents lblContentLanguage As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents drpContentLanguage As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents pnlAccessRight As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents h2AccessRightLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents lblRole As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents drpRole As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents lblGroup As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents repGroup As Global.System.Web.UI.WebControls.Repeater

    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button

    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    Protected WithEvents pnlPermission As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents h2Permission As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents repPermission As Global.System.Web.UI.WebControls.Repeater

    Protected WithEvents HFSelectedMaskLanguage As Global.System.Web.UI.WebControls.HiddenField

    Protected WithEvents SqlDataSourceDeleteRightsAndLabels As Global.System.Web.UI.WebControls.SqlDataSource

    Protected WithEvents SqlDataSourceDeleteNewsletterRightsAndLabels As Global.System.Web.UI.WebControls.SqlDataSource
End Class
