' Code-behind for a page that shows and edits the relations of the object held in Obj in four
' DataGrids: parent, child, inheriting and bequeathing. Page_Load creates Obj and hands it to the
' ObjectInfo1 control. On the first request, Page_PreRender sets the localized labels and binds
' the grids through LoadRelationGrids. On postbacks, the grid command handlers change
' EditItemIndex or a relation and then rebind through LoadRelationGrids. During that rebind,
' BindGridItem fills each row from its relation.
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Security.Permissions

Public Class Relations
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created fresh on every Load and shared by reference with the ObjectInfo1 control, so both
    ''' work on the same instance.
    ''' </summary>
    Public Obj As obj
    Private MaskLanguage As String
    ''' <summary>
    ''' Built in Page_PreRender from MaskLanguage, so it is Nothing during Page_Load and the command
    ''' handlers, and only Labelling may use it.
    ''' </summary>
    Private CULabelling As Labelling.Labelling

#Region "Web Form Designer Generated Code"

    'Diese Prozedur ist für den Web Form Designer erforderlich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Diese Methode ist vom Web Form Designer erforderlich.
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This runs before the postback event handlers, so Obj is set by the time any grid command
        ' calls LoadRelationGrids.
        Me.Obj = New obj

        Dim ObjectInfo As ObjectInfo
        ' The cast requires the page markup to contain a control with ID ObjectInfo1 of type
        ' ObjectInfo; otherwise the next line fails on Nothing.
        ObjectInfo = CType(Page.FindControl("ObjectInfo1"), ObjectInfo)
        ObjectInfo.Obj = Me.Obj
    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Falls back to language 0 when Identity.UILanguageId throws, because the empty Catch
        ' leaves this default in place.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Labelling.Labelling(CInt(MaskLanguage))

        ' Labels and grid data are set only on the first request; on postbacks the grids keep
        ' their view state unless a command handler rebinds them.
        If Not Page.IsPostBack Then
            Labelling()
            LoadRelationGrids()
        End If
    End Sub


    Private Sub Labelling()
        lblParentRelations.InnerText = CULabelling.getString("ParentRelationsLabel")
        lblInheritingParentRelations.InnerText = CULabelling.getString("InheritingParentRelationsLabel")
        lblChildRelations.InnerText = CULabelling.getString("ChildRelationsLabel")
        bequeathingRelations.InnerText = CULabelling.getString("BequeathingChildRelationsLabel")

        ' The column indexes must match the grid markup: for the parent and child grids, columns 5
        ' and 6 are the cells BindGridItem fills with status and type names.
        ParentRelationGrid.Columns(2).HeaderText = CULabelling.getString("ClassLabel")
        ParentRelationGrid.Columns(3).HeaderText = CULabelling.getString("ObjectNameLabel")
        ParentRelationGrid.Columns(4).HeaderText = CULabelling.getString("PositionLabel")
        ParentRelationGrid.Columns(5).HeaderText = CULabelling.getString("StatusLabel")
        ParentRelationGrid.Columns(6).HeaderText = CULabelling.getString("TypeLabel")

        InheritingRelationGrid.Columns(1).HeaderText = CULabelling.getString("ClassLabel")
        InheritingRelationGrid.Columns(2).HeaderText = CULabelling.getString("ObjectNameLabel")

        ChildRelationGrid.Columns(2).HeaderText = CULabelling.getString("ClassLabel")
        ChildRelationGrid.Columns(3).HeaderText = CULabelling.getString("ObjectNameLabel")
        ChildRelationGrid.Columns(4).HeaderText = CULabelling.getString("PositionLabel")
        ChildRelationGrid.Columns(5).HeaderText = CULabelling.getString("StatusLabel")
        ChildRelationGrid.Columns(6).HeaderText = CULabelling.getString("TypeLabel")

        BequeathingRelationGrid.Columns(1).HeaderText = CULabelling.getString("ClassLabel")
        BequeathingRelationGrid.Columns(2).HeaderText = CULabelling.getString("ObjectNameLabel")

    End Sub

    ''' <summary>
    ''' Maps each enum member name to its integer value, e.g. members A = 0 and B = 5 give {"A": 0,
    ''' "B": 5}. Enum.GetNames and Enum.GetValues return members in the same order, so index i pairs
    ''' a name with its own value; a Hashtable does not keep that order.
    ''' </summary>
    Public Function BindToEnum(ByVal enumType As Type) As Hashtable
        Dim arr1 As String()
        Dim arr2 As Array
        arr1 = System.Enum.GetNames(enumType)
        arr2 = System.Enum.GetValues(enumType)

        Dim ha As New Hashtable

        For i As Integer = 0 To arr1.Length - 1
            ha.Add(arr1(i), CInt(arr2.GetValue(i)))
        Next
        Return ha
    End Function

    ''' <summary>
    ''' The parent and child grids share one row binder because they use the same column layout.
    ''' </summary>
    Private Sub ParentRelationGrid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles ParentRelationGrid.ItemDataBound
        BindGridItem(e)
    End Sub

    Private Sub ChildRelationGrid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles ChildRelationGrid.ItemDataBound
        BindGridItem(e)
    End Sub

    Private Sub ParentRelationGrid_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ParentRelationGrid.EditCommand
        ' Rebinding after setting the index makes the row render in its edit template, which
        ' raises ItemDataBound with EditItem so BindGridItem can fill the controls.
        ParentRelationGrid.EditItemIndex = e.Item.ItemIndex
        LoadRelationGrids()
    End Sub

    Private Sub ChildRelationGrid_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ChildRelationGrid.EditCommand
        ChildRelationGrid.EditItemIndex = e.Item.ItemIndex
        LoadRelationGrids()
    End Sub

    Private Sub ParentRelationGrid_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ParentRelationGrid.CancelCommand
        ParentRelationGrid.EditItemIndex = -1
        LoadRelationGrids()
    End Sub

    Private Sub ChildRelationGrid_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ChildRelationGrid.CancelCommand
        ChildRelationGrid.EditItemIndex = -1
        LoadRelationGrids()
    End Sub

    Private Sub ParentRelationGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ParentRelationGrid.DeleteCommand
        Dim relation As New relation
        relation.Load(CInt(ParentRelationGrid.DataKeys(e.Item.ItemIndex)))
        ' The relation is deleted only if the child object has more than one parent relation. With
        ' a count of 1 nothing is removed, so an object never loses its last parent through this
        ' grid.
        If relation.ChildObj.ParentRelations.Count > 1 Then
            relation.Delete()
        End If

        ParentRelationGrid.EditItemIndex = -1
        LoadRelationGrids()
    End Sub

    Private Sub InheritingRelationGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles InheritingRelationGrid.DeleteCommand
        Dim relation As New relation
        relation.Load(CInt(InheritingRelationGrid.DataKeys(e.Item.ItemIndex)))
        relation.Delete()
        InheritingRelationGrid.EditItemIndex = -1
        LoadRelationGrids()
    End Sub
    Private Sub BequeathingRelationGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles BequeathingRelationGrid.DeleteCommand
        Dim relation As New relation
        relation.Load(CInt(BequeathingRelationGrid.DataKeys(e.Item.ItemIndex)))
        relation.Delete()
        InheritingRelationGrid.EditItemIndex = -1
        LoadRelationGrids()
    End Sub

    Private Sub ChildRelationGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ChildRelationGrid.DeleteCommand
        Dim relation As New relation
        relation.Load(CInt(ChildRelationGrid.DataKeys(e.Item.ItemIndex)))
        If relation.ChildObj.ParentRelations.Count > 1 Then
            relation.Delete()
        End If
        ChildRelationGrid.EditItemIndex = -1
        LoadRelationGrids()
    End Sub
    ''' <summary>
    ''' Display rows get the enum names of status, type and mode in cells 5–7. The edit row gets
    ''' dropdowns filled from the enums, with the current values preselected.
    ''' </summary>
    Private Sub BindGridItem(ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.Item Then
            Dim relation As relation
            relation = CType(e.Item.DataItem(), relation)
            e.Item.Cells(5).Text = System.Enum.GetName(GetType(RelationStatus), relation.Status)
            e.Item.Cells(6).Text = System.Enum.GetName(GetType(RelationType), relation.RelationType)
            e.Item.Cells(7).Text = System.Enum.GetName(GetType(RelationMode), relation.Mode)
        End If
        If e.Item.ItemType = ListItemType.EditItem Then
            Dim relation As relation
            relation = CType(e.Item.DataItem(), relation)
            Dim StatusDD As DropDownList = CType(e.Item.FindControl("StatusDropDown"), DropDownList)
            Dim TypeDD As DropDownList = CType(e.Item.FindControl("TypeDropDown"), DropDownList)
            Dim ModeDD As DropDownList = CType(e.Item.FindControl("ModeDropDown"), DropDownList)
            Dim PositionTextBox As TextBox = CType(e.Item.FindControl("PositionTextBox"), TextBox)
            PositionTextBox.Text = CStr(relation.Position)

            StatusDD.DataSource = BindToEnum(GetType(RelationStatus))
            StatusDD.DataBind()
            ' FindByValue returns Nothing when relation.Status is not a defined RelationStatus
            ' value, so this line expects a defined value; the same holds for type and mode below.
            StatusDD.Items.FindByValue(CStr(relation.Status)).Selected = True

            TypeDD.DataSource = BindToEnum(GetType(RelationType))
            TypeDD.DataBind()
            TypeDD.Items.FindByValue(CStr(relation.RelationType)).Selected = True

            ModeDD.DataSource = BindToEnum(GetType(RelationMode))
            ModeDD.DataBind()
            ModeDD.Items.FindByValue(CStr(relation.Mode)).Selected = True

        End If
    End Sub

    Private Sub LoadRelationGrids()
        ' The Mode column is shown in both the parent and child grids only when the setting is
        ' exactly "1". SaveRelation checks the same setting before reading the mode dropdown.
        If GetSettingValue("ChangeRelationMode") = "1" Then
            ParentRelationGrid.Columns(7).Visible = True
            childrelationgrid.Columns(7).Visible = True
        Else
            ParentRelationGrid.Columns(7).Visible = False
            childrelationgrid.Columns(7).Visible = False
        End If

        ' Only Master, Inheriting and Hierarchical relations are loaded for the parent and child
        ' grids.
        Dim RelationTypes As New List(Of RelationType) _
        (New RelationType() {RelationType.Master, RelationType.Inheriting, RelationType.Hierarchical})

        Dim parentRelations As New Renmenex.ContentUpdate.Relations
        parentRelations = Obj.LoadParentRelation(RelationTypes)
        ParentRelationGrid.DataSource = parentRelations
        ParentRelationGrid.DataBind()

        ' Child relations are ordered by the position column, so the edited Position value sets
        ' the row order.
        ChildRelationGrid.DataSource = obj.LoadChildRelation(RelationTypes, "obj_relations.position")
        ChildRelationGrid.DataBind()
        ' Each panel except the parent one is hidden when its grid has no rows after binding.
        If ChildRelationGrid.Items.Count > 0 Then
            ChildPanel.Visible = True
        Else
            ChildPanel.Visible = False

        End If

        InheritingRelationGrid.DataSource = obj.InheritingRelations
        InheritingRelationGrid.DataBind()
        If InheritingRelationGrid.Items.Count > 0 Then
            InheritingPanel.Visible = True
        Else
            InheritingPanel.Visible = False
        End If

        BequeathingRelationGrid.DataSource = obj.BequeathingRelations
        BequeathingRelationGrid.DataBind()
        If BequeathingRelationGrid.Items.Count > 0 Then
            BequeathingPanel.Visible = True
        Else
            BequeathingPanel.Visible = False
        End If

    End Sub

    Private Sub ParentRelationGrid_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ParentRelationGrid.UpdateCommand
        ' The edit index is cleared before SaveRelation rebinds, so the row returns to read-only
        ' display.
        ParentRelationGrid.EditItemIndex = -1
        SaveRelation(CInt(ParentRelationGrid.DataKeys(e.Item.ItemIndex)), e)

    End Sub

    Private Sub ChildRelationGrid_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ChildRelationGrid.UpdateCommand
        ChildRelationGrid.EditItemIndex = -1
        SaveRelation(CInt(ChildRelationGrid.DataKeys(e.Item.ItemIndex)), e)
    End Sub

    ''' <summary>
    ''' Loads the relation by its grid DataKey, copies the edit-row values onto it and then rebinds
    ''' all grids.
    ''' </summary>
    Private Sub SaveRelation(ByVal relationId As Integer, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        Dim relation As New relation
        Dim positionTextBox As TextBox = CType(e.Item.FindControl("PositionTextBox"), TextBox)
        Dim statusDD As DropDownList = CType(e.Item.FindControl("StatusDropDown"), DropDownList)
        Dim typeDD As DropDownList = CType(e.Item.FindControl("TypeDropDown"), DropDownList)

        relation.Load(relationId)
        ' Position changes only for non-empty numeric text; "abc" or "" keeps the loaded value.
        If positionTextBox.Text <> "" AndAlso IsNumeric(positionTextBox.Text) Then
            relation.Position = CInt(positionTextBox.Text)
        End If
        If statusDD.SelectedIndex <> -1 Then
            relation.Status = CType(CInt(statusDD.SelectedValue), RelationStatus)
        End If
        If typeDD IsNot Nothing Then
            Dim iType As Integer = -1
            ' A value that fails TryParse becomes -1, and any negative value leaves RelationType
            ' unchanged; e.g. "2" sets type 2, while "x" does nothing.
            If Not Integer.TryParse(typeDD.SelectedValue, iType) Then
                iType = -1
            End If
            If iType >= 0 Then
                relation.RelationType = CType(iType, RelationType)
            End If

        End If
        ' ModeDropDown is read only when the Mode column is enabled, matching the visibility rule
        ' in LoadRelationGrids.
        If GetSettingValue("ChangeRelationMode") = "1" Then
            Dim ModeDD As DropDownList = CType(e.Item.FindControl("ModeDropDown"), DropDownList)
            If ModeDD.SelectedIndex <> -1 Then
                relation.Mode = CType(CInt(ModeDD.SelectedValue), RelationMode)
            End If
        End If
        LoadRelationGrids()
    End Sub

End Class
