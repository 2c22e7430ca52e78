' Renders a navigable tree of web, rubric and page objects as HTML table rows, starting at the
' StartObj query value. Page_Load first reads the depth setting, the language and the ids, then
' records the current object and its ancestors in arrFolder. ObjList then recurses and expands
' only branches on that chain or flagged OpenInCUNavi. The script literals emit JavaScript that
' reloads this page with a new currentObj and the same language.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate.Utilities
Partial Public Class PageExplorer
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private StartObj As Obj
    Private CurrentObj As Obj
    Private StartID As Integer = 0
    Private CurrentID As Integer = 0
    ''' <summary>
    ''' Holds the current object id at index 0, followed by its ancestors in the order
    ''' GetParentObjects returns them. ObjList uses it to decide which branches to open.
    ''' </summary>
    Private arrFolder As Integer()
    Private Parents As Objects
    Private languageID As Integer = UtilCommon.GetDefaultLanguage
    ''' <summary>
    ''' Caps how many arrFolder entries ObjList checks. The default is 50, and the PageExplorerDepth
    ''' setting can replace it.
    ''' </summary>
    Private objTreeDepth As Integer = 50
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        StartObj = New Obj
        CurrentObj = New Obj
        Dim tmp As String = Utility.GetSettingValue("PageExplorerDepth")
        If tmp <> "" Then
            ' TryParse sets the target to 0 on failure, so a non-numeric setting leaves only
            ' arrFolder(0), the current object, being checked.
            Integer.TryParse(tmp, objTreeDepth)
        End If

        If Request.QueryString("Lang") <> "" Then
            languageID = Request.QueryString("Lang")
        End If
        If Request.QueryString("StartObj") <> "" Then
            StartID = Request.QueryString("StartObj")
        End If

        StartObj.Load(StartID)
        StartObj.LanguageCode = languageID

        If Request.QueryString("currentObj") <> "" Then
            CurrentID = Request.QueryString("CurrentObj")
            CurrentObj.Load(CurrentID)
            ' ReDim with Parents.Count yields Count+1 slots: for current 40 with parents 30 and 10
            ' the array is 40, 30, 10.
            Parents = CurrentObj.GetParentObjects(99)
            Dim i As Integer
            ReDim arrFolder(Parents.Count)
            arrFolder(0) = CurrentID
            For Each tempObj As Obj In Parents
                i += 1
                arrFolder(i) = tempObj.Id
            Next
        End If

        Script1Literal.Text = "document.location.href = ""PageExplorer.aspx?currentObj="" + id + ""&Lang=" & languageID & """ "
        Script2Literal.Text = "document.location.href = ""PageExplorer.aspx?currentObj="" + id + ""&Lang=" & languageID & """"

        ObjListLiteral.Text = ObjList(StartObj, "", False)


    End Sub

    ''' <summary>
    ''' Walks mobj.Objects from index 1, skipping objects that fail LanguageCheck or are read-only.
    ''' Hidden objects and classes other than Web, Rubric and Page get special = 2, so neither they
    ''' nor their children are rendered. Pages link to page(id, caption, live URL), with the caption
    ''' and URL JavaScript-escaped and then attribute-encoded; folders link to folder(id).
    ''' </summary>
    Function ObjList(ByVal mobj As Obj, ByVal einzug As String, ByVal open As Boolean) As String

        Dim anzahl, intcounter As Integer
        Dim href As String = ""
        Dim tmpobj As Obj
        Dim ausgabe As String = ""
        Dim p As Integer

        Dim neueinzug As String
        Dim lastnode As String
        Dim open2 As Boolean
        Dim [class] As Integer
        Dim objectID As Integer
        Dim special As Integer
        Dim font As String = ""
        Dim hidedata As String = ""

        anzahl = mobj.Objects.Count
        For intcounter = 1 To anzahl
            special = 0
            tmpobj = mobj.Objects(intcounter)
            If tmpobj.LanguageCheck() AndAlso Not tmpobj.IsReadOnly Then
                If tmpobj.Properties("Visible").Value.ToLower() = "hidden" Then
                    special = 2
                End If
                objectID = tmpobj.Id
                [class] = tmpobj.ClassId

                Select Case [class]
                    Case CUClass.Web, CUClass.Rubric
                        href = """Javascript:folder(" & objectID & ")"""
                    Case CUClass.Page
                        href = """Javascript:page(" & objectID & ",'" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(tmpobj.Caption)) + "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode("http://" & mobj.Web.LiveServer & tmpobj.Link)) & "')"""
                    Case Else
                        special = 2
                End Select

                If special < 2 Then
                    ausgabe = ausgabe & "<tr><td height=22 valign=bottom nowrap class=menu>"

                    ausgabe = ausgabe & einzug

                    ' The last child draws a closing node and blank indentation for its
                    ' descendants, while the others draw a vertical line so the tree lines
                    ' continue below.
                    If anzahl = intcounter Then
                        lastnode = "<img src=img/lastnode.gif width=16 height=22 border=0 align=bottom >"
                        neueinzug = einzug & "<img src=img/blank.gif width=16 height=22 border=0 align=bottom >"
                    Else
                        lastnode = "<img src=img/node.gif width=16 height=22 border=0 align=bottom >"
                        neueinzug = einzug + "<img src=img/vertline.gif width=16 height=22 border=0 align=bottom >"
                    End If

                    ausgabe = ausgabe & lastnode

                    ausgabe = ausgabe & "<a href=" & href & "  class=" & """folder""  >"

                    ' The current object is bolded and tagged with id aktivhidden.
                    If CurrentID = tmpobj.Id Then
                        font = "font-weight:bold;"
                        hidedata = "id=""aktivhidden"""
                    Else
                        font = ""
                        hidedata = ""
                    End If
                    ausgabe = ausgabe & "<img  vspace=0  class=folder  src='img/class/class" & tmpobj.ClassId & ".gif'  border=0 ><span style='vertical-align: middle; font-size : 11px;" & font & "' " & hidedata & " > " + HttpUtility.HtmlEncode(tmpobj.Properties("Caption").Value) + "</span></a></td></tr>" & vbCr

                    open2 = False
                    ' arrFolder exists only when a current object was given, hence this guard. For
                    ' arrFolder 40, 30, 10 and depth 50, indexes 0 to 2 are scanned.
                    If CurrentID <> 0 Then
                        Dim endPosition As Integer = UBound(arrFolder)
                        If endPosition > objTreeDepth Then
                            endPosition = objTreeDepth
                        End If

                        For p = 0 To endPosition
                            If arrFolder(p) = tmpobj.Id And tmpobj.ShowChildObjects Then
                                open2 = True
                                Exit For
                            End If
                        Next
                    End If
                    ' A branch opens when the object is on the current chain and ShowChildObjects
                    ' is set, or whenever OpenInCUNavi is non-empty.
                    If open2 Or tmpobj.Properties("OpenInCUNavi").Value <> "" Then
                        ausgabe = ausgabe & ObjList(tmpobj, neueinzug, open)
                    End If

                End If
            End If
        Next

        Return ausgabe

    End Function
End Class
