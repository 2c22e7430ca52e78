Imports System.Web
Imports System.Web.UI

''' <summary>
''' Page base class that holds the content page object and can reuse it from the ASP.NET cache.
''' Before loading placeholders, it applies any copy or relation request carried in the request.
''' </summary>
Public Class CUPage
    Inherits System.Web.UI.Page

    Private mCUPage As Page
    Private mObjCaching As Boolean

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        mCUPage = New Page
        ' The cache key is "cupage", the language code, "-" and the Id; for example, language 1
        ' and Id 42 give "cupage1-42". This matches the key written in Page_Unload, and
        ' placeholders loaded afterwards receive the cached page when one is found.
        If ObjCaching = True AndAlso Not Me.Page.Cache("cupage" & CType(Me.MyCUPage, Obj).LanguageCode & "-" & Me.MyCUPage.Id) Is Nothing Then
            Me.mCUPage = CType(Me.Page.Cache("cupage" & Me.MyCUPage.LanguageCode & "-" & Me.MyCUPage.Id), Page)
        End If
        LoadPlaceholder(Me)

    End Sub

    Public Property MyCUPage() As Page
        Get
            Return mCUPage
        End Get
        Set(ByVal Value As Page)
            mCUPage = Value
        End Set
    End Property

    Public Property ObjCaching() As Boolean
        Get
            Return mObjCaching
        End Get
        Set(ByVal Value As Boolean)
            mObjCaching = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads CUControlId, CUSourceId and CUTargetId through Request, which searches the query
    ''' string, form, cookies and server variables. CInt throws on non-numeric text.
    ''' </summary>
    Public Sub LoadPlaceholder(ByVal webpage As System.Web.UI.Page)
        If webpage Is Nothing Then
            Throw New ArgumentNullException("webpage")
        End If

        'QueryString Variablen auslesen (CopyID, cutargetId und Source Id)
        Dim _CUControlId, _CUSourceId, _CUTargetId As Integer
        Dim _CUControl As Obj

        If webpage.Request("CUControlId") <> "" Then
            _CUControlId = CInt(webpage.Request("CUControlId"))
            _CUControl = New Obj(_CUControlId)

            If webpage.Request("CUSourceId") <> "" Then
                _CUSourceId = CInt(webpage.Request("CUSourceId"))
            End If
            If webpage.Request("cutargetid") <> "" Then
                _CUTargetId = CInt(webpage.Request("CUTargetId"))
            End If

            ' A source id of -2 copies the control to the target. Otherwise, a positive target
            ' gets a new hierarchical relation to the control. A positive source id then has its
            ' relation removed, so the two steps together move the control from source to target.
            If _CUSourceId = -2 Then
                _CUControl.Admin.Copy(_CUTargetId, True)
            Else
                If _CUTargetId > 0 Then ObjAdmin.InsertRelation(_CUTargetId, _CUControl.Id, RelationMode.Normal, RelationType.Hierarchical)
            End If
            If _CUSourceId > 0 Then
                _CUControl.DeleteRelationTo(_CUSourceId)
            End If
        End If

        Dim area As Obj
        Dim cont As Container
        'Bereiche
        For Each area In MyCUPage.Areas
            'Objektbereiche hinzufügen
            For Each cont In area.Containers
                'Objektliste hinzufügen
                MyCUPage.Containers.Add(cont.ObjName, cont.Id)
            Next
        Next

        Dim ct As Container
        ' Containers from every area were added above, so placeholders in any area are found. Only
        ' containers whose ContainerType is "1" and whose name matches a CUPlaceholder control id
        ' are loaded.
        For Each ct In MyCUPage.Containers
            If ct.Properties.Item("ContainerType").Value = "1" Then 'Placeholder
                If webpage.FindControl(ct.ObjName) IsNot Nothing Then
                    Dim ph As CUPlaceholder = Nothing
                    ph = TryCast(webpage.FindControl(ct.ObjName), CUPlaceholder)
                    If Not IsNothing(ph) Then
                        With ph
                            .Container = ct
                            .CUPage = MyCUPage
                            .LoadData()
                        End With
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If ObjCaching = True Then
            ' Stores the page object under the key read in OnInit, with an absolute expiry five
            ' minutes from now.
            Me.Page.Cache.Insert("cupage" & CType(Me.MyCUPage, Obj).LanguageCode & "-" & Me.MyCUPage.Id, Me.MyCUPage, Nothing, Date.Now().AddMinutes(5), Nothing)
        End If
    End Sub

End Class
