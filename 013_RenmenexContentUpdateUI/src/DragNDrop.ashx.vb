Imports System.Web
Imports System.Web.SessionState
Imports CUBase

''' <summary>
''' Receives drag-and-drop events. When CUControlId is positive, the dropped object is trashed,
''' linked, copied or moved between placeholders. Without a control it stores the library panel's
''' position in cookies, and it writes a short status text.
''' </summary>
Public Class DragNDrop
    Implements System.Web.IHttpHandler, IReadOnlySessionState

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim controlId As Integer = 0

        Dim position, source, target As Integer
        Dim response, libraryX, libraryY, elem As String
        position = 0
        response = ""
        libraryX = ""
        libraryY = ""
        elem = ""
        ' Request values are converted implicitly to Integer, so a non-numeric value throws.
        ' source and target stay 0 when absent.
        If context.Request("CUControlId") <> "" Then controlId = context.Request("CUControlId")
        If context.Request("LibraryX") <> "" Then libraryX = context.Request("LibraryX")
        If context.Request("LibraryY") <> "" Then libraryY = context.Request("LibraryY")
        If context.Request("ElementId") <> "" Then elem = context.Request("ElementId")
        If context.Request("Position") <> "" Then position = context.Request("Position")
        If context.Request("CUSourceId") <> "" Then source = context.Request("CUSourceId")
        If context.Request("CUTargetid") <> "" Then target = context.Request("CUTargetId")

        If controlId > 0 Then response = ManageCommand(controlId, source, target, position, elem)
        If controlId = 0 Then
            If libraryX <> "" Then
                ' Any coordinate containing "-" is stored as "0px".
                If libraryX.IndexOf("-") > -1 Then libraryX = "0px"
                If libraryY.IndexOf("-") > -1 Then libraryY = "0px"
                context.Response.Cookies("libraryX").Value = libraryX
                context.Response.Cookies("libraryY").Value = libraryY
                response = context.Response.Cookies("libraryY").Value
            End If
        End If
        context.Response.Write(response)
    End Sub

    ''' <summary>
    ''' Parameters are untyped, so the comparisons are late-bound. Target -1 trashes, source -2
    ''' copies, source 0 links, and both positive moves; any other combination returns "".
    ''' </summary>
    Private Function ManageCommand(ByVal controlId, ByVal sourceId, ByVal targetId, ByVal position, ByVal element) As String
        Dim container As New Obj(controlId)
        ' reload or trash
        If targetId = -1 And sourceId > 0 Then
            Return TrashDrop(container, sourceId)
        ElseIf sourceId = -2 And targetId > 0 Then
            Return CopyToPlaceHolder(container, targetId, position)
        ElseIf sourceId = 0 And targetId > 0 Then
            Return RelationToPlaceHolder(container, targetId, position)
        ElseIf sourceId > 0 And targetId > 0 Then
            Return MoveFromPlaceHolder(container, targetId, sourceId, position)
        End If
        Return ""
    End Function

    Private Function TrashDrop(ByVal container As Obj, ByVal sourcePlaceHolderId As Integer) As String
        ' An object under more than one parent only loses its link to the source placeholder,
        ' which is then renumbered. With its last link, its children's shadow and file objects are
        ' removed before the object is trashed.
        If container.ParentRelations.Count > 1 Then
            container.DeleteRelationTo(sourcePlaceHolderId)
            ReorderPlaceHolder(sourcePlaceHolderId)
        Else
            ' delete shadow objects
            ObjAdmin.DeleteShadowObjectsForChildren(container.Id)
            UtilDirectory.DeleteChildrenFileObjects(container)
            container.Trash()
        End If
        Return "deleted"
    End Function

    Private Function MoveFromPlaceHolder(ByVal container As Obj, ByVal placeHolderId As Integer, ByVal sourcePlaceHoderId As Integer, ByVal position As Integer) As String
        ' The target placeholder is renumbered before insertion. When source and target are the
        ' same, only the position changes.
        ReorderPlaceHolder(placeHolderId)
        If placeHolderId <> sourcePlaceHoderId Then
            ObjAdmin.InsertRelation(placeHolderId, container.Id, RelationMode.Normal, RelationType.Hierarchical)
            container.DeleteRelationTo(sourcePlaceHoderId)
            ReorderPlaceHolder(sourcePlaceHoderId)
        End If
        ' The position can only be set once the relation to the target exists.
        container.GetRelationTo(placeHolderId).Position = position
        Return "moved from " & sourcePlaceHoderId & " to " & placeHolderId
    End Function

    Private Function RelationToPlaceHolder(ByVal container As Obj, ByVal placeHolderId As Integer, ByVal position As Integer)
        ReorderPlaceHolder(placeHolderId)
        ObjAdmin.InsertRelation(placeHolderId, container.Id, RelationMode.Normal, RelationType.Hierarchical)
        container.GetRelationTo(placeHolderId).Position = position
        Return "reload"
    End Function

    Private Function CopyToPlaceHolder(ByVal container As Obj, ByVal placeHolderId As Integer, ByVal position As Integer)
        ReorderPlaceHolder(placeHolderId)
        Dim newobj As Obj = container.Admin.Copy(placeHolderId, True)
        newobj.GetRelationTo(placeHolderId).Position = position
        Try
            Dim toplevelId As Integer = 0
            Dim parentobjects As Objects = newobj.GetParentObjects(CUClass.Page)
            If parentobjects.Count > 0 Then
                ' The entry at index Count is used as the top-level page. If none is found, the
                ' placeholder itself takes that role.
                toplevelId = parentobjects(parentobjects.Count).Id
            End If
            If toplevelId <= 0 Then toplevelId = placeHolderId
            ObjAdmin.CopyCategories(toplevelId, newobj.Id)
            ObjAdmin.BequeathCategories(newobj.Id, toplevelId, "1,2")

            Dim parentobj As New Obj(toplevelId)
            If parentobj.ParentPages.Count > 0 Then
                UtilDirectory.CopyPathTemplatePathToFileObj(parentobj.ParentPages(1))
            End If

        Catch ex As Exception
            DevLog.Write("DragNDrop.ashx.[CopyToPlaceHolder]", ex.ToString)
        End Try
        ' Starts the copy's "create" workflow only when one is assigned, that is, when its Id is
        ' positive.
        If newobj.Events("create").Workflow.Id > 0 Then
            newobj.Events("create").Workflow.Start()
        End If
        Return "reload"
    End Function

    ''' <summary>
    ''' Reloads the placeholder and renumbers its child relations; every drop calls it before
    ''' changing relations.
    ''' </summary>
    Private Sub ReorderPlaceHolder(ByVal placeholderId As Integer)
        Dim placeholder As New Obj(placeholderId)
        placeholder.Admin.ReOrderChildRelation()
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            ' Returning False gives each request a new handler instance.
            Return False
        End Get
    End Property

End Class
