Partial Public Class adminIndex
    Inherits System.Web.UI.Page

    Dim mUser As New User
    Dim strRubrikList, strWebList As String
    Dim Obj As Obj
    Dim intObj_id As Integer
    Dim Relation As Relation
    Dim intWebID As Integer
    ''' <summary>
    ''' Holds the ids of objects whose subtrees are expanded; ObjList descends into a child only
    ''' when the child's id appears here.
    ''' </summary>
    Dim arrFolder() As String
    ''' <summary>
    ''' Page-level counter used only while filling arrFolder from the parent chain; ObjList declares
    ''' its own local i.
    ''' </summary>
    Dim i As Integer = 0
    Dim Parents As Objects

    Dim intLanguageID As Integer
    Dim foldermatch As Boolean
    Dim god As String
    Dim intTyp As Integer
    Dim strMaster, strObjList As String

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Dieser Methodenaufruf ist für den Web Form-Designer erforderlich
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Obj = New Obj
        Relation = New Relation

        '*** UserID ***
        Dim intUser_Id As Integer = -1
        intUser_Id = Identity.ContactId
        mUser.Load(intUser_Id)

        'languagecode
        If Request.QueryString("Lang") <> "" Then
            ' The Lang query value wins over the Lang cookie, which wins over the default
            ' language; the string is converted implicitly to Integer.
            intLanguageID = Request.QueryString("Lang")
        Else
            If Not Request.Cookies("Lang") Is Nothing AndAlso Request.Cookies("Lang").Value <> "" Then
                intLanguageID = Request.Cookies("Lang").Value
            Else
                intLanguageID = UtilCommon.GetDefaultLanguage
            End If
        End If

        strObjList = Request.QueryString("objList")

        If Request.QueryString("obj_id") = "" Then
            ' Without obj_id, arrFolder has one empty entry that matches no object, and intObj_id
            ' 0 makes only the first listed web expand.
            ReDim arrFolder(0) : intObj_id = 0
        Else

            intObj_id = Request.QueryString("obj_id")
            If strObjList = "" Then
                'Ordnerstruktur im FilesystemWindow aufbauen
                Obj.Load(intObj_id)
                Parents = Obj.GetParentObjects(99)
                ' The array gets Parents.Count + 1 slots: the selected object at index 0, then its
                ' parents. For example, object 57 with parents 12 and 3 gives {"57","12","3"}, so
                ' every ancestor is expanded.
                ReDim arrFolder(Parents.Count)
                arrFolder(0) = CStr(Obj.Id)
                For Each mObj As Obj In Parents
                    i += 1
                    arrFolder(i) = CStr(mObj.Id)
                Next
            Else

                ' objList is the dash-joined id path built by ObjList. For example, "3-12-57"
                ' splits to {"3","12","57"}.
                arrFolder = strObjList.Split("-".ToCharArray)

            End If
        End If

        ' Object 0 is the root whose Objects are the webs listed below; the language code is
        ' applied after loading.
        Obj.Load(0)

        Obj.LanguageCode = intLanguageID

        'for gods only - simple links to important pages
        If Identity.RoleId = 10 Then god = "<li><a href=""CUContact.aspx"" target=""cu_main"" ><img src=""img/the_eye_of_god.gif"" alt="""" /></a></li><li>&nbsp;</li>"

        Dim i1, i2 As Integer
        Dim ifoldermatch As Boolean
        For Each webObj As Obj In Obj.Objects

            ' Webs are listed only for role ids above 4; for other users the list stays empty.
            If Identity.RoleId > 4 Then

                ' i1 counts listed webs so that, without obj_id, only the first one is expanded.
                i1 += 1
                ' ObjList reads intWebID to put WebID into each child link, so it must be set
                ' before ObjList runs for this web.
                intWebID = webObj.Id

                ifoldermatch = False
                If intObj_id <> 0 Then


                    ' A web is expanded when its id appears anywhere in arrFolder.
                    For i2 = 0 To UBound(arrFolder)
                        If arrFolder(i2) = CStr(webObj.Id) Then ifoldermatch = True

                    Next
                Else
                    If i1 = 1 Then ifoldermatch = True
                End If

                strWebList &= "<li><a href=""properties.aspx?parent_id=0&obj_id=" & webObj.Id & "&Lang=" & webObj.LanguageCode & """ target=""cu_main"" onclick=""folder(" & webObj.Id & ",'')"" title=""" & Server.HtmlEncode(webObj.ObjName) & """><img src=""img/class/class" & webObj.ClassId & ".gif"" alt="""" />" & Server.HtmlEncode(webObj.ObjName) & "</a></li>" & vbNewLine
                If ifoldermatch Then
                    strWebList &= ObjList(webObj, "", False, "") & "<li>&nbsp;</li>"
                Else
                    strWebList &= "<li>&nbsp;</li>"
                End If

            End If

        Next

        strRubrikList = strWebList

        ' The generated script uses JavaScript variables id and strflag. It reloads this page with
        ' the chosen object and path, and the #strflag anchor scrolls to the link whose name
        ' equals that path.
        ScriptLiteral.Text = "document.location.href = ""adminIndex.aspx?Lang=" & intLanguageID & "&obj_id="" + id + ""&objList="" + strflag + ""#"" + strflag;"
        GodLiteral.Text = god
        RubrikLiteral.Text = strRubrikList

    End Sub

    ''' <summary>
    ''' Builds the &lt;li&gt; rows for mobj's children and recurses into children listed in
    ''' arrFolder; einzug is the accumulated indentation images, and flag is the dash-joined id path
    ''' from the web down.
    ''' </summary>
    Public Function ObjList(ByVal mobj As Obj, ByVal einzug As String, ByVal open As Boolean, ByVal flag As String) As String

        Dim childs_liste As String
        Dim childs_list As String = ""
        Dim s1 As String
        Dim i, i2, i3 As Integer
        Dim intTyp As Integer
        Dim childObj As Obj
        Dim parentid As Integer
        Dim link, strEinzugNeu, Blattsymbol As String
        Dim strStatusIcon As String = String.Empty

        childs_liste = ""
        parentid = mobj.Id
        ' On the top call, flag becomes the parent id, for example "3". Each child extends it, for
        ' example to "3-12".
        If flag = "" Then flag = flag & parentid


        'Kind
        i2 = mobj.Objects.Count
        ' Objects is indexed from 1 here. i2 is the full count, so the child at index i2 is drawn
        ' as the last node.
        For i3 = 1 To i2

            childObj = mobj.Objects(i3)

            ' strMaster and foldermatch are page fields shared with the recursive calls, so they
            ' are reset for each child, and strMaster is used in the icon name before any
            ' recursion.
            strMaster = ""
            foldermatch = False
            intTyp = 0

            Dim mpObj As New Obj(childObj.Id)


            strStatusIcon = String.Empty

            ' Any status other than 1 adds a suffix to the icon file. For example, class 4 with
            ' "PH" and status 0 gives class4PH--0.gif.
            If Not mpObj.Status_Obj.Equals(1) Then
                strStatusIcon = "--" & mpObj.Status_Obj.ToString
            End If


            ' Children with status 0 are skipped unless the user's ObjectStatus is True.
            If mpObj.Status_Obj.Equals(0) AndAlso mUser.ObjectStatus = False Then
                Continue For
            End If

            Dim lokalflag As String = flag & "-" & childObj.Id

            childs_list = childs_list & "<li>" & einzug

            ' After the last child, descendants get blank indentation; after any other child, a
            ' vertical line continues.
            If i2 = i3 Then

                Blattsymbol = "<img src=""img/lastnode.gif"" alt="""" />"
                strEinzugNeu = einzug & "<img src=""img/blank.gif"" alt="""" />"
            Else

                Blattsymbol = "<img src=""img/node.gif"" alt="""" />"
                strEinzugNeu = einzug & "<img src=""img/vertline.gif"" alt="""" />"
            End If
            ' Non-image children get an onclick calling folder with their id and path; image
            ' children instead get an oncopy alert showing their id.
            If childObj.ClassId <> CUClass.Image Then
                If childObj.ClassId = CUClass.Container Then
                    ' For containers, the relation from this parent is loaded. RelationType 2 sets
                    ' "M", and because it is checked after ContainerType, it overrides "PH".
                    Relation.ParentId = parentid : Relation.ChildId = childObj.Id : Relation.Load()
                    intTyp = Relation.RelationType
                    If childObj.Properties("ContainerType").Value = "1" OrElse childObj.Properties("ContainerType").Value = "2" Then strMaster = "PH"
                End If

                If intTyp = 2 Then strMaster = "M"

                link = "<a href=""properties.aspx?parent_id=" & parentid & "&obj_id=" & childObj.Id & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" Onclick=""folder(" & childObj.Id & ",'" & lokalflag & "')"" name=""" & lokalflag & """ title=""" & Server.HtmlEncode(childObj.ObjName) & """>"
            Else
                link = "<a href=""properties.aspx?parent_id=" & parentid & "&obj_id=" & childObj.Id & "&WebID=" & intWebID & "&Lang=" & intLanguageID & """ target=""cu_main"" oncopy=""alert('" & childObj.Id & "')"" name=""" & lokalflag & """ title=""" & Server.HtmlEncode(childObj.ObjName) & """>"
            End If

            childs_list = childs_list & Blattsymbol & link & _
                    "<img src=""img/class/class" & childObj.ClassId & strMaster & strStatusIcon & ".gif"" alt="""" />" & Server.HtmlEncode(childObj.ObjName) & "</a></li>" & Chr(13)

            For i = 0 To UBound(arrFolder)
                ' The subtree is appended once for each matching entry, so an id listed twice in
                ' arrFolder renders its subtree twice.
                If arrFolder(i) = CStr(childObj.Id) Then childs_list = childs_list & ObjList(childObj, strEinzugNeu, open, lokalflag)
            Next

            ' Containers also list the other pages they belong to.
            If childObj.ClassId = CUClass.Container Then childs_list = childs_list & ListParentPages(childObj, mobj.Id, strEinzugNeu, lokalflag)

            ' childs_liste takes the running list on each pass, so the returned value includes
            ' every child that was not skipped.
            childs_liste = childs_list

            s1 = ""

        Next

        ObjList = childs_liste

    End Function

    ''' <summary>
    ''' Lists mobj's ParentPages except parentID, with the given indentation and a fixed class3
    ''' icon; each link is named with the path plus the page id, and no WebID is added.
    ''' </summary>
    Public Function ListParentPages(ByVal mobj As Obj, ByVal parentID As Integer, ByVal strEinzug As String, ByVal strFlag As String) As String

        Dim strChildList As String = ""
        Dim link As String
        Dim strBlattsymbol As String = "<img src=""img/Parentnode.gif"" alt="""" />"

        For Each mPage As Page In mobj.ParentPages
            If mPage.Id <> parentID Then
                link = "<a href=""properties.aspx?parent_id=" & parentID & "&obj_id=" & mPage.Id & "&Lang=" & intLanguageID & """ target=""cu_main"" name=""" & strFlag & "-" & mPage.Id & """ title=""" & Server.HtmlEncode(mPage.ObjName) & """>"
                strChildList = strChildList & "<li>" & strEinzug & strBlattsymbol & link & _
                                "<img src=""img/class/class3.gif"" alt="""" />" & Server.HtmlEncode(mPage.ObjName) & "</a></li>" & Chr(13)
            End If
        Next
        ListParentPages = strChildList

    End Function

End Class
