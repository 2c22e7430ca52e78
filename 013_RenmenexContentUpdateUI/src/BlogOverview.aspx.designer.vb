Option Strict On
Option Explicit On


Partial Public Class BlogOverview

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''lblBlogOverview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBlogOverview As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''spanAddNewBlog control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanAddNewBlog As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblTotalText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalText As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTotalEntries control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalEntries As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFoundText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFoundText As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTotalFound control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalFound As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFilter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ddlIsPublished control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlIsPublished As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtDateFromFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDateFromFilter As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtDateToFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDateToFilter As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtTitleFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTitleFilter As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtAuthorFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAuthorFilter As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtThemeFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtThemeFilter As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtTagFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTagFilter As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtLanguageFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtLanguageFilter As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''lbkExcuteFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbkExcuteFilter As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblExcuteFilterButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblExcuteFilterButton As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbkResetFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbkResetFilter As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblResetFilterButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblResetFilterButton As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hfObjBlogId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfObjBlogId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hfPageIndex control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfPageIndex As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hfPageSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfPageSize As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hfSortField control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfSortField As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hfSortDirection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfSortDirection As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hfLanguageId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfLanguageId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hfIsFirstPageLoad control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfIsFirstPageLoad As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''RptOverviews control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RptOverviews As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''btnDisplayMore control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisplayMore As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''myModalLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents myModalLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblCaption control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCaption As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtNewCaption control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNewCaption As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblBlogPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBlogPage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ddlBlogPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlBlogPage As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnCopy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCopy As Global.System.Web.UI.WebControls.Button
End Class
