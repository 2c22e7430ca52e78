' Implements a page that either creates a new object as a child or parent of the object named by
' the obj_id query value, or adds existing objects as its children. Page_Load sets the UI texts in
' the user's language and loads that object, then hands it to the ObjectInfo control.
' Page_PreRender wires up the library button and fills the class list. Creating an object
' redirects to properties.aspx, while adding relations reloads the directory frame of the parent
' window.
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.ContentUpdate.UI.CUControls
Imports System.Web.UI
Imports Renmenex.ContentUpdate.MultiText
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate.DtoRepository.Dtos
Imports Renmenex.ContentUpdate.UI.ScriptIncludes

Public Class NewObject
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reloaded from obj_id on every request, postbacks included, so both click handlers can rely
    ''' on it because ASP.NET runs Load before postback events.
    ''' </summary>
    Public Obj As Obj
    Dim CULabelling As Renmenex.Labelling.Labelling
    Dim MaskLanguage As String

#Region " Web Form Designer generierter Code "

    'Hinweis: Die folgende Prozedur wird vom Web Form Designer benötigt.
    'Das Bearbeiten ist nur mit dem Web Form Designer möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Der Web Form-Designer benötigt diesen Methodenaufruf.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Stays "0" when reading Identity.UILanguageId throws, since the empty Catch swallows the
        ' error.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))
        Labelling()

        Obj = New Obj
        Obj.Load(CInt(Request.QueryString("obj_id")))

        Dim objInfo As ObjectInfo
        objInfo = CType(Page.FindControl("ObjectInfo1"), ObjectInfo)
        objInfo.Obj = Obj
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Runs in PreRender, after Page_Load has set Obj, so its Id is available here.
        LibraryButton.Attributes.Add("Onclick", "openLibrary(" & Me.Obj.Id & ")")

        ' Items are bound only on the first request, and on postbacks the list keeps its items and
        ' selection through view state.
        If Not Page.IsPostBack Then
            ClassDropDown.DataSource = Obj.Classes
            ' Key supplies the visible text and Value supplies the id that NewObjectButton_Click
            ' reads as the icon id.
            ClassDropDown.DataTextField = "Key"
            ClassDropDown.DataValueField = "Value"
            ClassDropDown.DataBind()
        End If
    End Sub

    Private Sub Labelling()
        NewObjectLegend.InnerText = CULabelling.getString("CreateNewObjectLabel")
        ChildCheckBox.Text = CULabelling.getString("ChildObjectLabel")
        ParentCheckBox.Text = CULabelling.getString("ParentObjectLabel")
        ClassLabel.InnerText = CULabelling.getString("ObjectTypeLabel") & ":"
        NameLabel.InnerText = CULabelling.getString("NameLabel") & ":*"
        NewObjectButton.Text = CULabelling.getString("OKButton")
        NewObjectInfoLabel.Text = CULabelling.getString("NewObjectInfoLabel")

        NewRelationLegend.InnerText = CULabelling.getString("NewRelationLabel")
        ObjectRelationLabel.InnerText = CULabelling.getString("ObjectIDLabel") & ":"
        NewRelationButton.Text = CULabelling.getString("OKButton")
        ErrorLabel.Text = CULabelling.getString("ObjectCreationMessage")

        LibraryButton.Value = CULabelling.getString("LibraryObjectButton")
    End Sub

    Private Sub NewObjectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewObjectButton.Click
        ' An empty name ends the handler silently, with no message shown.
        If NameTextBox.Text = "" Then Exit Sub

        Dim UI As New UtilityUI
        Dim ParentId As Integer
        Dim ObjId As Integer

        Dim NewObj As Obj

        Dim ObjectName As String

        ParentId = Obj.Id
        NewObj = New Obj
        Dim NewIconId As Integer = CInt(ClassDropDown.SelectedValue)
        ObjectName = NameTextBox.Text
        ObjectName = Utility.ReplaceCharacter(ObjectName)

        ' In the child case ObjId is the new object and ParentId stays the current object. In the
        ' else case ObjId stays the current object and ParentId becomes the newly created parent.
        If ChildCheckBox.Checked Then
            ObjId = ObjAdmin.CreateCUObject(NewIconId, ObjectName, Obj.Id)
            NewObj.Load(ObjId)

            If NewObj.ClassId = CUClass.Page Or NewObj.ClassId = CUClass.Container OrElse NewObj.ClassId = CUClass.BlogPage Then
                ' Both objects are switched to each language before the copy, so Categories is
                ' copied language by language; CopyCategories then runs once after the loop.
                For Each lang As Language In NewObj.Languages
                    NewObj.LanguageCode = lang.Id
                    Obj.LanguageCode = lang.Id
                    NewObj.Properties("Categories").Value = Obj.Properties("Categories").Value
                Next
                ObjAdmin.CopyCategories(Obj.Id, NewObj.Id, True)
            End If
        Else
            ObjId = ParentId
            ParentId = Obj.CreateParentCUObject(NewIconId, ObjectName)
            NewObj.Load(ParentId)
        End If

        ' The caption uses the raw text box value, while creation used the name after
        ' ReplaceCharacter.
        NewObj.Caption = NameTextBox.Text

        Dim Langcode As Integer = 0
        ' A Lang value is used only if it parses as an integer. For example, Lang=2 gives 2, while
        ' Lang=abc or a missing Lang gives the default language.
        If (Request.QueryString.Get("Lang") Is Nothing) Or
           (Not Request.QueryString.Get("Lang") Is Nothing AndAlso Not Int32.TryParse(Request.QueryString.Get("Lang").ToString, Langcode)) Then
            Langcode = UtilCommon.GetDefaultLanguage()
        End If

        If NewIconId = 3 Then
            ' In the parent case ObjId is the current object's id, so the rewrite entry points at
            ' that object, not the new one.
            Dim urlRewriteDto As New UrlRewriteDto()
            urlRewriteDto.LanguageId = NewObj.LanguageCode
            urlRewriteDto.PageName = ObjectName
            urlRewriteDto.UndaObjectPageId = ObjId
            urlRewriteDto.UserId = Identity.ContactId
            UrlRewriteUtils.CreateUrlRewrite(urlRewriteDto)
        End If

        Response.Redirect("properties.aspx?parent_id=" & ParentId & "&obj_id=" & ObjId & "&Reload=1&Lang=" & Langcode)
    End Sub

    Private Sub NewRelationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewRelationButton.Click
        Dim ids As String
        ids = ObjectRelationTextBox.Text
        If ids = "" Then Exit Sub

        Dim aids() As String
        ' Splits on both ';' and ','. For example, "12;15,abc" gives "12", "15" and "abc", and the
        ' non-numeric "abc" is skipped by IsNumeric.
        aids = ids.Split(";,".ToCharArray)
        Dim i As Integer
        Dim id As Integer

        Dim NewObj As Obj
        Dim notfound As Boolean

        For i = 0 To aids.Length - 1
            notfound = True
            If IsNumeric(aids(i)) Then
                id = CInt(aids(i))
                ' The current object's own id and the ids of its parent objects are never added.
                ' They make ErrorLabel visible instead, and the loop goes on with the remaining
                ' ids.
                If id <> Obj.Id Then
                    For Each NewObj In Obj.GetParentObjects(99)
                        If NewObj.Id = id Then
                            notfound = False
                            Exit For
                        End If
                    Next
                Else
                    notfound = False
                End If

                If notfound Then
                    Obj.AddChild(id)
                Else
                    ErrorLabel.Visible = True
                End If
            End If
        Next

        ' Reassigning the directory frame's href to itself reloads that frame so it shows the new
        ' relations.
        Page.RegisterClientScriptBlock("ClientScript", "<script> parent.directory.document.location.href = parent.directory.document.location.href </script>")
    End Sub
End Class
