' A placeholder that, during load, resolves a Container object from its Name. It walks up the
' control tree to the nearest CUContainer, CUControl, CUPage or CUObjectSet repeater item and
' takes that ancestor's child container collection plus its preview, language and mail settings.
' It then picks the named entry from that collection. If that yields an object with Id 0, it loads
' the container directly by numeric id or by name, scoped to the resolved web id, and applies any
' page-level settings captured during the walk. Because ASP.NET raises Load parent-first, a nested
' CUContainer can read its parent's already-resolved Container.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.Utility
Public Class CUContainer
    Inherits PlaceHolder

    Private mContainer As Container
    Private mName As String
    ''' <summary>
    ''' Set from Web at the start of each resolution and applied only when loading by a non-numeric
    ''' name.
    ''' </summary>
    Private webId As Integer = 0

    Public Property Web() As String

    Public Property Container() As Container
        Get
            Return mContainer
        End Get
        Set(ByVal value As Container)
            mContainer = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    ''' <summary>
    ''' Fills Container in three steps: inherit from the nearest ancestor, select by name from the
    ''' inherited collection, and fall back to a direct load when nothing with a nonzero Id was
    ''' found.
    ''' </summary>
    Private Sub getParentContainer()
        webId = UtilCommon.GetObjIdByNameOrId(Me.Web)
        Dim pc As Control = Me.Parent
        Dim pr As CUControl
        Dim cs As New Containers()
        ' The set flags record that page-level values were captured, so they can be applied only
        ' if the direct load path runs.
        Dim pagePreview As Boolean = False
        Dim setPreview As Boolean = False
        Dim setLanguage As Boolean = False
        Dim lngCode As Integer = UtilCommon.GetDefaultLanguage()
        Dim setIsMail As Boolean = False
        Dim testcuPage As Boolean = False

        ' A fresh object gives the ancestor branches a target for their settings even when no
        ' collection is found.
        Container = New Container()
        If mName <> "" Then
            Do While pc IsNot Nothing
                If TypeOf pc Is CUContainer Then
                    Dim prt As CUContainer = CType(pc, CUContainer)
                    cs = prt.Container.Containers
                    Container.Preview = prt.Container.Preview
                    Container.LanguageCode = prt.Container.LanguageCode
                    Container.IsMail = prt.Container.IsMail
                    Exit Do
                ElseIf TypeOf pc Is CUControl Then
                    pr = CType(pc, CUControl)
                    If pr.Container IsNot Nothing Then
                        cs = pr.Container.Containers
                        Container.Preview = pr.CUPage.Preview
                        Container.LanguageCode = pr.CUPage.LanguageCode
                        Container.IsMail = pr.CUPage.IsMail
                    Else
                        pagePreview = pr.CUPage.Preview
                        lngCode = pr.CUPage.LanguageCode
                        setIsMail = pr.CUPage.IsMail
                        setPreview = True
                        setLanguage = True
                    End If

                    Exit Do
                ElseIf TypeOf pc Is CUPage Then
                    Dim prt As CUPage = CType(pc, CUPage)
                    cs = prt.MyCUPage.Containers
                    Container.Preview = prt.MyCUPage.Preview
                    Container.LanguageCode = prt.MyCUPage.LanguageCode
                    Container.IsMail = prt.MyCUPage.IsMail
                    pagePreview = prt.MyCUPage.Preview
                    lngCode = prt.MyCUPage.LanguageCode
                    setIsMail = prt.MyCUPage.IsMail
                    setPreview = True
                    testcuPage = True
                    setLanguage = True
                    Exit Do
                ElseIf TypeOf pc Is RepeaterItem Then
                    Dim rip As RepeaterItem = CType(pc, RepeaterItem)
                    If TypeOf rip.Parent Is CUObjectSet Then
                        Dim rop As CUObjectSet = CType(rip.Parent, CUObjectSet)
                        ' Header and footer items have no data row, so only language and mail are
                        ' copied and the collection stays empty.
                        If rip.ItemType = ListItemType.Header Or rip.ItemType = ListItemType.Footer Then
                            Container.LanguageCode = rop.ObjectSet.LanguageCode
                            Container.IsMail = rop.ObjectSet.IsMail
                        Else
                            ' Item data is looked up one past the zero-based ItemIndex; the first
                            ' item (ItemIndex 0) reads Containers(1).
                            cs = rop.Containers(rip.ItemIndex + 1).Containers
                            Container.Preview = rop.ObjectSet.Preview
                            Container.LanguageCode = rop.ObjectSet.LanguageCode
                            Container.IsMail = rop.ObjectSet.IsMail
                        End If
                        ' A RepeaterItem whose parent is not a CUObjectSet does not stop the walk.
                        Exit Do
                    End If
                End If
                pc = pc.Parent
            Loop
        End If

        ' Replacing Container here means settings copied onto the fresh object during the walk
        ' survive only when the collection is empty.
        If cs.Count > 0 Then
            Container = cs(mName)
        End If

        If Container.Id = 0 Then
            ' A numeric name such as "42" loads container 42; any other name is loaded by name.
            If IsNumeric(mName) Then
                Container.Load(CType(mName, Integer))
            Else
                If webId > 0 Then
                    Container.WebId = webId
                End If
                Container.LoadByName(mName)
            End If

            ' Page values override whatever the loaded container carries, but only on the direct
            ' load path.
            If setPreview Then
                Container.Preview = pagePreview
                Container.LanguageCode = lngCode
            End If

            If setLanguage Then
                Container.IsMail = setIsMail
            End If
        End If

    End Sub

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Resolved before the base call, so Container is ready for Load handlers and for child
        ' controls, which load after this one.
        getParentContainer()
        MyBase.OnLoad(e)
    End Sub
End Class
