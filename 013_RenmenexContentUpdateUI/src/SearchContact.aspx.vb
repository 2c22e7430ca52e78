' Searches contacts through the stored procedure udsp_NL_SearchContact, shows the matches in a
' grid with sortable column headers, and lets the user pick one contact for the window returned by
' getWin(). The search button and the header sort links both lead to GetSearchUsers. It saves the
' chosen sort in ViewState before binding, so RowDataBound can build each header link from the
' current sort while the grid renders. Each data row's import link closes this window and passes
' the contact's id, surname, first name and email to individualContentContacts.SelectContact.
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports Renmenex.Labelling
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class SearchContact
    Inherits System.Web.UI.Page
    Private Property CurrentSortExpression() As String
        Get
            Return ViewState("_CurrentSortExpression_")
        End Get

        Set(ByVal value As String)
            ViewState("_CurrentSortExpression_") = value
        End Set
    End Property

    Private Property CurrentSortDirection() As String
        Get
            Return ViewState("_CurrentSortDirection_")
        End Get

        Set(ByVal value As String)
            ViewState("_CurrentSortDirection_") = value
        End Set
    End Property

    ''' <summary>
    ''' The search sort pair lives in ViewState, so it survives postbacks. It is Nothing until the
    ''' first search sets it and is read by the header binding.
    ''' </summary>
    Private Property SearchCurrentSortExpression() As String
        Get
            Return ViewState("_SearchCurrentSortExpression_")
        End Get

        Set(ByVal value As String)
            ViewState("_SearchCurrentSortExpression_") = value
        End Set
    End Property

    Private Property SearchCurrentSortDirection() As String
        Get
            Return ViewState("_SearchCurrentSortDirection_")
        End Get

        Set(ByVal value As String)
            ViewState("_SearchCurrentSortDirection_") = value
        End Set
    End Property

#Region " Punkte in den Listen "
    Dim MaskLanguage As Integer
    Dim CULabelling As Renmenex.Labelling.Labelling

    ''' <summary>
    ''' Runs on every request, postbacks included, before the click handlers, so CULabelling is
    ''' ready whenever those handlers or row binding use it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        MaskLanguage = 0
        ' Any exception while reading the identity's language is swallowed, and language 0 is used
        ' instead.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)
        Labelling()
        MaskTabbar1.AddTab(CULabelling.getString("SearchContactLabel"), "")
    End Sub

    Private Sub Labelling()
        butRelationSearch.Text = CULabelling.getString("SearchButton")
        butRelationClose.Value = CULabelling.getString("CancelButton")
        lblLegendSelection.InnerText = CULabelling.getString("SelectionLabel")
    End Sub

    ''' <summary>
    ''' Expects CommandArgument to be two Base64 parts joined by a pipe, sort field first and
    ''' direction second. Without a pipe, list(1) is out of range.
    ''' </summary>
    Protected Sub SearchSort_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lbSort As LinkButton = CType(sender, LinkButton)
        Dim list() As String = lbSort.CommandArgument.Split("|"c)
        Dim SortField As String = Utility.Base64Decode2(list(0))
        Dim SortDirection As String = Utility.Base64Decode2(list(1))
        LoadSearchUsers(SortField, SortDirection)
    End Sub

    Private Sub LoadSearchUsers(ByVal sortField As String, ByVal sortDirection As String)
        GetSearchUsers(sortField, sortDirection)
    End Sub

    Private Sub GetSearchUsers(ByVal sortField As String, ByVal sortDirection As String)
        ' These are stored before the query runs, because DataBind raises RowDataBound, which
        ' reads them for the header links. An empty or null field falls back to "surname", and an
        ' empty or null direction falls back to "ASC".
        SearchCurrentSortExpression = IIf(String.IsNullOrEmpty(sortField), "surname", sortField)
        SearchCurrentSortDirection = IIf(String.IsNullOrEmpty(sortDirection), "ASC", sortDirection)

        'SQL-Parameter vorbereiten
        Try
            ' Builds six parameters. Each filter box is trimmed, so "  Smith " is sent as "Smith".
            ' A box that is blank after trimming is sent as DBNull, not as an empty string.
            Dim para(5) As SqlParameter
            If Not txbRelationContactID.Text.Trim = "" Then
                para(0) = New SqlParameter("@contact_id", txbRelationContactID.Text.Trim)
            Else
                para(0) = New SqlParameter("@contact_id", Convert.DBNull)
            End If
            If Not txbRelationSurName.Text.Trim = "" Then
                para(1) = New SqlParameter("@surname", txbRelationSurName.Text.Trim)
            Else
                para(1) = New SqlParameter("@surname", Convert.DBNull)
            End If
            If Not txbRelationFirstName.Text.Trim = "" Then
                para(2) = New SqlParameter("@firstname", txbRelationFirstName.Text.Trim)
            Else
                para(2) = New SqlParameter("@firstname", Convert.DBNull)
            End If
            If Not txbRelationEmail.Text.Trim = "" Then
                para(3) = New SqlParameter("@email", txbRelationEmail.Text.Trim)
            Else
                para(3) = New SqlParameter("@email", Convert.DBNull)
            End If
            ' The sort is passed as parameter values. The header links supply qualified names such
            ' as NL_CONTACT.surname.
            para(4) = New SqlParameter("@sortField", SearchCurrentSortExpression)
            para(5) = New SqlParameter("@sortDirection", SearchCurrentSortDirection)
            ' Any failure is caught below: the grid is hidden, so no earlier result stays shown, and
            ' the error is told in a message.
            Dim ds As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_NL_SearchContact", para)
            ' The grid binds to the first table of the returned DataSet.
            dgdRelation.DataSource = ds
            dgdRelation.DataBind()
            dgdRelation.Visible = True
        Catch ex As Exception
            dgdRelation.Visible = False
            ' The localized error text and exception message go inside a double-quoted JavaScript
            ' string literal, so they are escaped first. The fixed key "SearchError" registers the
            ' script only once per page.
            ClientScript.RegisterStartupScript(Me.GetType(), "SearchError", "alert(""" & JsStringArgument(CULabelling.getString("ErrorLabel") & ": " & ex.Message) & """);", True)
        End Try

    End Sub

    Private Sub dgdRelation_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles dgdRelation.RowDataBound
        ' Each header sort link gets its column's qualified field name, the current sort pair and
        ' a localized caption.
        If e.Row.RowType = DataControlRowType.Header Then
            Dim lb As LinkButton
            lb = e.Row.FindControl("lnkSearchID")
            UtilCommon.MakeSortItem(lb, "NL_CONTACT.contact_id", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("IDLabel"))

            lb = e.Row.FindControl("lnkSearchSurname")
            UtilCommon.MakeSortItem(lb, "NL_CONTACT.surname", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("NameLabel"))
            lb = e.Row.FindControl("lnkSearchFirstname")
            UtilCommon.MakeSortItem(lb, "NL_CONTACT.firstname", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("FirstNameLabel"))
            lb = e.Row.FindControl("lnkSearchEmail")
            UtilCommon.MakeSortItem(lb, "NL_CONTACT.email", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("EmailLabel"))
            lb = e.Row.FindControl("lnkSearchAddress")
            UtilCommon.MakeSortItem(lb, "NL_CONTACT.address_1", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("AddressLabel"))
            lb = e.Row.FindControl("lnkSearchCity")
            UtilCommon.MakeSortItem(lb, "NL_CONTACT.City", SearchCurrentSortExpression, SearchCurrentSortDirection, CULabelling.getString("CityLabel"))
        ElseIf e.Row.RowType = DataControlRowType.Separator Or e.Row.RowType = DataControlRowType.DataRow Then
            ' The link's href is replaced by JavaScript that closes this popup and then calls
            ' SelectContact on getWin(). Convert.ToString turns a DBNull column into an empty
            ' string, so each of the four arguments is a string.
            Dim lb As LinkButton = CType(e.Row.FindControl("lnkImport"), LinkButton)
            Dim contactID As String = Convert.ToString(CType(e.Row.DataItem, DataRowView).Row("contact_id"))
            Dim nachname As String = Convert.ToString(CType(e.Row.DataItem, DataRowView).Row("surname"))
            Dim vorname As String = Convert.ToString(CType(e.Row.DataItem, DataRowView).Row("firstname"))
            Dim email As String = Convert.ToString(CType(e.Row.DataItem, DataRowView).Row("email"))
            ' Link auf übernehmen neu setzen
            lb.Attributes.Add("href", String.Format("javascript:window.close();getWin().individualContentContacts.SelectContact(""{0}"", ""{1}"", ""{2}"", ""{3}"");", JsStringArgument(contactID), JsStringArgument(nachname), JsStringArgument(vorname), JsStringArgument(email)))
        End If
    End Sub

    Private Shared Function JsStringArgument(ByVal value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025")
    End Function

    Private Sub butRelationSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butRelationSearch.Click
        ' A button search always restarts with surname ascending, which drops any sort chosen
        ' earlier from a header link.
        GetSearchUsers("NL_CONTACT.surname", "ASC")
    End Sub

#End Region

End Class
