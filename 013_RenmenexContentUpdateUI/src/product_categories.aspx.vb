Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.ContentUpdate
Imports Renmenex.CUBusinessLogic
Imports Renmenex.Labelling

''' <summary>
''' Lists product categories as a checkbox tree for one object and button reference, and on save
''' rewrites that object's category links to match the checked boxes.
''' </summary>
Public Class ProductCategories
    Inherits System.Web.UI.Page

    Protected CULabelling As Renmenex.Labelling.Labelling
    Protected CurrentLanguage As Integer = 0
    Protected CurrentObjId As Integer = 0
    ''' <summary>
    ''' The 1 here is always replaced in Page_Load: Byte.TryParse stores 0 when button is missing or
    ''' not a byte, e.g. '300', and the Integer fields likewise end at 0 on bad input.
    ''' </summary>
    Protected CurrentButtonReference As Byte = 1
    Protected CurrentStartingCategory As Integer = 0
    ''' <summary>
    ''' Name of every rendered checkbox and the form key Save reads back; both uses must match.
    ''' </summary>
    Protected Const CheckboxFormName As String = "SelectedCategories"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objIdParam As String = ""
        Dim langParam As String = ""
        Dim buttonReferenceParam As String = ""
        Dim categoryParam As String = ""

        objIdParam = Request.QueryString("obj_id")
        langParam = Request.QueryString("lang")
        buttonReferenceParam = Request.QueryString("button")
        categoryParam = Request.QueryString("category")

        ' Parsed on every request, postbacks included, because Save works from these values.
        Integer.TryParse(objIdParam, CurrentObjId)
        Integer.TryParse(langParam, CurrentLanguage)
        Byte.TryParse(buttonReferenceParam, CurrentButtonReference)
        Integer.TryParse(categoryParam, CurrentStartingCategory)

        ' Labels and the tree are built only on first load; on a save postback the tree is rebuilt
        ' by Save through initTree.
        If Not IsPostBack Then
            initLabelling()
            initTree()
        End If
    End Sub

    Private Sub initLabelling()
        CULabelling = New Renmenex.Labelling.Labelling(CurrentLanguage)

        ltCategoryProduct.Text = CULabelling.getString("ProductCategoriesButton")
        btnClose.Text = CULabelling.getString("CloseButton")
        btnSave.Text = CULabelling.getString("SaveButton")
    End Sub

    Private Sub initTree()
        ' Each row of the stored procedure's first result set raises
        ' rptCategoryProduct_OnItemDataBound, which renders its cell and checkbox.
        Dim dt As DataTable = GetAllProductCategories(CurrentLanguage, CurrentObjId, CurrentButtonReference, CurrentStartingCategory)

        rptCategoryProduct.DataSource = dt
        rptCategoryProduct.DataBind()
    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Save()
    End Sub

    Protected Sub rptCategoryProduct_OnItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        Dim dataItem As System.Data.DataRowView
        Dim ltCell1 As Literal
        Dim ltCheckbox As Literal
        Dim level As Integer
        Dim categoryStyle As String
        Dim isChecked As String
        Dim isSelectable As Boolean
        Dim parentStyle As String
        Dim categoryName As String

        ' Header, footer and separator items carry no data row and are skipped.
        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then
            dataItem = DirectCast(e.Item.DataItem, DataRowView)
            ltCell1 = DirectCast(e.Item.FindControl("ltCell1"), Literal)
            ltCheckbox = DirectCast(e.Item.FindControl("ltCheckbox"), Literal)
            level = Convert.ToInt32(dataItem("level"))

            categoryStyle = ""
            ' Level drives indentation of 20 pixels per level, e.g. level 2 gives
            ' padding-left:40px; top-level rows are also bold.
            If (level = 0) Then
                categoryStyle = "font-weight: bolder;"

            End If

            isChecked = String.Empty
            ' Equals(1) compares with a boxed Integer, so only an Int32 value of 1 marks the box;
            ' a Boolean True or a Long 1 does not.
            If (dataItem("checked").Equals(1)) Then
                isChecked = "checked='checked'"
            End If

            isSelectable = True
            ' Boolean.TryParse replaces the True default: text other than 'True' or 'False', such
            ' as '1', yields False and hides both checkbox and label.
            Boolean.TryParse(dataItem("selectable"), isSelectable)
            parentStyle = ""
            If (Not isSelectable) Then
                parentStyle = "style='display:none'"
            End If

            categoryName = ""
            If (Not String.IsNullOrEmpty(dataItem("categoryname"))) Then
                categoryName = dataItem("categoryname").ToString()
            End If

            ' {0} is the category name, {1} the indent in pixels and {2} the bold style.
            ltCell1.Text = String.Format("<td style=""padding-left:{1}px;{2}""><div>{0}</div></td>", categoryName, level * 20, categoryStyle)
            ' The id becomes e.g. 'SelectedCategories-17'; all boxes share one name, so the
            ' browser posts the checked values under that key, which Request.Form joins with
            ' commas. The parent attribute carries parent_id.
            ltCheckbox.Text = String.Format("<input id='{1}-{0}' type='checkbox' value='{0}'  class='regular-checkbox' name='{1}' {2} {3} parent='{4}'/><label for='{1}-{0}' {3}></label>", dataItem("PROD_base_Category_id").ToString(), CheckboxFormName, isChecked, parentStyle, dataItem("parent_id").ToString())
        End If
    End Sub

    ''' <summary>
    ''' First deletes links for unchecked categories, then inserts links for newly checked ones,
    ''' refreshes the overview data and rebuilds the tree.
    ''' </summary>
    Public Sub Save()
        Dim checkedCategories As String = String.Empty
        checkedCategories = Request.Form(CheckboxFormName)

        Dim validCategoryIds As New List(Of String)
        If Not String.IsNullOrEmpty(checkedCategories) Then
            ' Only parts that parse as integers are kept and re-emitted from the parsed value,
            ' e.g. '12, 7,abc' becomes '12,7', so the list spliced into the SQL below holds only
            ' numbers and commas.
            For Each categoryPart As String In checkedCategories.Split(","c)
                Dim parsedCategoryId As Integer
                If Integer.TryParse(categoryPart.Trim(), parsedCategoryId) Then validCategoryIds.Add(parsedCategoryId.ToString())
            Next
        End If
        checkedCategories = String.Join(",", validCategoryIds)

        ' With nothing checked the list becomes '0', so the NOT IN (0) delete removes every link
        ' for this object and button reference except one to a category 0.
        If (String.IsNullOrEmpty(checkedCategories)) Then
            checkedCategories = "0"
        End If

        'Keep the old behavior (Remove the not exist category, combine it with save the category)
        Dim mtStatementForRemoveCategory As String = String.Format("DELETE FROM PROD_Base_Object_Category WHERE fk_obj_id = {0} AND fk_PROD_base_Category_id NOT IN ({1}) AND button_reference = {2}", CurrentObjId, checkedCategories, CurrentButtonReference)
        ' Runs before the insert so stale links are gone whether or not anything new is added.
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, mtStatementForRemoveCategory)

        ' The insert selects the checked ids from PROD_base_Category, so ids without a category
        ' row are dropped, and it skips ids already linked for this object and button, so
        ' re-saving adds no duplicates. Rows are stamped with GETDATE() and the current contact
        ' id.
        If (Not checkedCategories = "0") Then
            '! Normaly MT doesn't write in the LCT or creator_created_id only date_created, fk_contact_id_created. But LCT is set by LCT trigger (From 4.3 the Modified trigger writes now LCT and LMT!).
            Dim mtStatementForAddNewCategory As String = "INSERT INTO PROD_Base_Object_Category " & vbCrLf & _
                                                         "  ( " & vbCrLf & _
                                                         "    -- PROD_Base_Object_Category_id -- this column value is auto-generated " & vbCrLf & _
                                                         "    fk_obj_id, " & vbCrLf & _
                                                         "    button_reference, " & vbCrLf & _
                                                         "    fk_PROD_base_Category_id, " & vbCrLf & _
                                                         "    date_created, " & vbCrLf & _
                                                         "    fk_contact_id_created " & vbCrLf & _
                                                         "  ) " & vbCrLf & _
                                                         "SELECT " & CurrentObjId.ToString() & " AS fk_obj_id, " & CurrentButtonReference & " AS button_reference, " & vbCrLf & _
                                                         "       PROD_base_Category_id, " & vbCrLf & _
                                                         "       GETDATE() AS date_created, " & vbCrLf & _
                                                         "       " & Identity.ContactId.ToString() & " AS fk_contact_id_created " & vbCrLf & _
                                                         "FROM   PROD_base_Category " & vbCrLf & _
                                                         "WHERE  PROD_base_Category.PROD_base_Category_id IN (" & checkedCategories & ") " & vbCrLf & _
                                                         "       AND PROD_base_Category.PROD_base_Category_id NOT IN (SELECT PROD_Base_Object_Category.fk_PROD_base_Category_id " & vbCrLf & _
                                                         "                                                            FROM   PROD_Base_Object_Category " & vbCrLf & _
                                                         "                                                            WHERE  PROD_Base_Object_Category.fk_obj_id = " & CurrentObjId.ToString() & vbCrLf & _
                                                         "                                                                   AND PROD_Base_Object_Category.button_reference = " & CurrentButtonReference.ToString() & vbCrLf & _
                                                         "                                                                   AND PROD_Base_Object_Category.fk_PROD_base_Category_id IN (" & checkedCategories & "))"

            'AND LCT.modifikator_created_id = 'MT' -> this cause a problem in MT trigger, LCT set to 1900 becaue in fact MT write the LCT but it is set again by LCT Trigger to NULL!!
            'AND LCT.modifikator_created_id = 'MT' is not necessary because the LCT for MT must always set to NULL shouldn't set to 1900 or any date -> indicate that the MT few min ago create it.

            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, mtStatementForAddNewCategory)
        End If
        'Exec MT for save the temporary changes data in WebProductOverview table
        'source: USP_CU_CONTENTOBJECT_SAVE.sql
        If CurrentObjId > 0 Then UpdateWebProductOverview(CurrentObjId)

        ' Rebinds the repeater so the page shows the state just saved.
        initTree()
    End Sub

    ''' <summary>
    ''' Returns an empty DataTable when the procedure yields no result set, so binding shows no rows
    ''' instead of failing.
    ''' </summary>
    Private Function GetAllProductCategories(languageId As Integer, objId As Integer, buttonReference As Byte, categoryId As Integer) As DataTable
        Dim dtsAllProductCategories As New DataSet
        Dim dtAllProductCategories As New DataTable

        ' Upper bound 3 gives four slots, one per parameter below.
        Dim prms(3) As SqlParameter
        prms(0) = New SqlParameter("@fk_language_id", languageId)
        prms(1) = New SqlParameter("@obj_id", objId)
        prms(2) = New SqlParameter("@button_reference", buttonReference)
        prms(3) = New SqlParameter("@category_id", categoryId)

        dtsAllProductCategories = SqlHelper.ExecuteDataset(ConnString, CommandType.StoredProcedure, "udsp_PROD_Select_All_Object_Categories", prms)

        If (dtsAllProductCategories.Tables.Count > 0) Then
            dtAllProductCategories = dtsAllProductCategories.Tables(0)
        End If

        Return dtAllProductCategories
    End Function

    ''' <summary>
    ''' Errors are traced and swallowed, so a failed overview update never stops Save from
    ''' rebuilding the tree.
    ''' </summary>
    Private Sub UpdateWebProductOverview(ByVal objPartId As Integer)
        Dim prms(1) As SqlParameter
        prms(0) = New SqlParameter("@ObjPartId", SqlDbType.Int)
        prms(0).Value = objPartId
        prms(1) = New SqlParameter("@UserId", SqlDbType.NVarChar)
        prms(1).Value = Identity.ContactId

        Try
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_PROD_Update_Data_WebProductOverview_WhenPartChangeCategory", prms)
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("udsp_PROD_Update_Data_WebProductOverview_WhenPartChangeCategory failed for object part {0}: {1}", objPartId, ex.ToString())
        End Try
    End Sub
End Class
