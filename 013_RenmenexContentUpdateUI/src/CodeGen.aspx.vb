Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

Public Class CodeGen
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created fresh on every request in Page_Load. ContainerList and the generators read its Id,
    ''' ClassId, Parent and Containers to decide what code to emit.
    ''' </summary>
    Private CUPage As Renmenex.ContentUpdate.Page
    ''' <summary>
    ''' Holds the master container of the object set that ContainerList is currently expanding, so
    ''' the inner lists describe one item of that set.
    ''' </summary>
    Private MasterContainer As Renmenex.ContentUpdate.Container
    ''' <summary>
    ''' Holds the selected dropdown value: "VBScript", "VB", "CUTag" or "C#". Each generator
    ''' branches on it with Select Case.
    ''' </summary>
    Private CodeLang As String
    ''' <summary>
    ''' Starts False on every request. Only StartGenerator sets it, and only for mail pages;
    ''' ContainerList then wraps each object-set item in StartTag/EndTag output.
    ''' </summary>
    Private isMail As Boolean
    ''' <summary>
    ''' Mirrors ScriptCheckbox. When False, strCodeHead and strPageLoad are built but left out of
    ''' CodeTextBox.
    ''' </summary>
    Private ShowScript As Boolean = True
    ''' <summary>
    ''' Copied from CUPage.Id on every load; within this class it is only assigned.
    ''' </summary>
    Public obj_id As String
    ''' <summary>
    ''' Output buffers, joined in this order: strPageHead (directives), strCodeHead (declarations or
    ''' the VBScript Set block), strPageLoad (Page_Load body), strCode (markup). They start as
    ''' Nothing, which VB concatenation treats as "".
    ''' </summary>
    Private strCode As String, strCodeHead As String, strPageHead As String, strPageLoad As String
    ''' <summary>
    ''' Name of the container that ContainerList is processing; it becomes both the generated
    ''' variable name and the Containers key.
    ''' </summary>
    Private strContainer As String
    Private strSubContainer As String
    ''' <summary>
    ''' Mail-only markup for the log image and profile link, appended after strCode.
    ''' </summary>
    Private strMailCode As String
    ''' <summary>
    ''' STag/ETag wrap a server block and end the line with vbCr; ET closes a block without a line
    ''' break so two expressions can share a line; QT is the double-quote character (Chr(34)) used
    ''' around attribute values and keys.
    ''' </summary>
    Private STag As String = "<%", ETag As String = "%>" & vbCr, ET As String = "%>", QT As String = Chr(34)
    ''' <summary>
    ''' UI language id passed to Labelling; it stays "0" when Identity.UILanguageId cannot be read.
    ''' </summary>
    Private MaskLanguage As String
    Private CULabelling As Renmenex.Labelling.Labelling

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Runs on every request, including the postback from WriteButton. The generated code is
    ''' therefore rebuilt from the current dropdown and checkbox before WriteButton_Click runs, and
    ''' overwrites any edits posted back in CodeTextBox.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CUPage = New Renmenex.ContentUpdate.Page
        ' Preset so the empty Catch below leaves a usable default when reading the identity
        ' throws.
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try
        ' Must be created before Labelling() runs, because that method reads localized strings
        ' from it.
        CULabelling = New Labelling.Labelling(MaskLanguage)
        ' Labels, dropdown items and the template path are filled only on first load; on postback
        ' they are restored from view state. Without this guard DropDown would insert duplicate
        ' items.
        If Not IsPostBack Then
            Labelling()
            DropDown()
            TemplateTextBox.Text = CUPage.Properties("Template").Value
        End If
        ' On first load this is "CUTag", the default that DropDown selects.
        CodeLang = LanguageDropDown.SelectedItem.Value  ' "VBScript"
        ShowScript = ScriptCheckbox.Checked
        obj_id = CUPage.Id
        ' Containers get a user-control skeleton from ContainerGenerator; every other class gets a
        ' full page from StartGenerator.
        If CUPage.ClassId = CUClass.Container Then
            ContainerGenerator(CodeLang)
        Else
            StartGenerator(CodeLang)
        End If

    End Sub
    ''' <summary>
    ''' Only the language label and the two button captions come from CULabelling; the title,
    ''' "Script: " and "Template: " are fixed strings.
    ''' </summary>
    Private Sub Labelling()
        TitleLabel.Text = "ContentUpdate Code-Generator"
        LanguageLabel.Text = CULabelling.getString("LanguageLabel")
        ScriptLabel.Text = "Script: "
        TemplateLabel.Text = "Template: "
        TemplateButton.Text = CULabelling.getString("BrowseButton")
        ' The browse button calls a client-side BrowseWindow function with the argument
        ' 'Template'.
        TemplateButton.Attributes.Add("onClick", "BrowseWindow('Template')")
        WriteButton.Text = CULabelling.getString("WriteButton")

    End Sub
    ''' <summary>
    ''' The item values are the ProgLang keys matched in every Select Case. The display text differs
    ''' from those keys, e.g. " ASP.NET VB " maps to "VB".
    ''' </summary>
    Private Sub DropDown()
        LanguageDropDown.Items.Insert(0, New ListItem(" ASP VBScript ", "VBScript"))
        LanguageDropDown.Items.Insert(1, New ListItem(" ASP.NET VB ", "VB"))
        LanguageDropDown.Items.Insert(2, New ListItem("CUTags", "CUTag"))
        LanguageDropDown.Items.Insert(3, New ListItem(" ASP.NET C# ", "C#"))
        LanguageDropDown.SelectedValue = "CUTag"

    End Sub
    ''' <summary>
    ''' Emits one inline expression per field. For example, strContainer "News", field "Title" and
    ''' Tab "" give &lt;%=News.Fields("Title").value %&gt; followed by vbCr. A container without
    ''' fields yields "".
    ''' </summary>
    Function FieldList(ByVal strContainer As String, ByVal Container As Renmenex.ContentUpdate.Container, ByVal Tab As String) As String
        ' Generiert <% =Container.Fields("Fieldname").Value %> 
        Dim CUField As Renmenex.ContentUpdate.Field
        FieldList = ""
        For Each CUField In Container.Fields
            ' The round brackets here are turned into C# indexers later by the replacement at the
            ' end of ContainerList.
            FieldList = FieldList & Tab & STag & "=" & strContainer & ".Fields(" & QT & CUField.ObjName & QT & ").value " & ETag
        Next

    End Function

    ''' <summary>
    ''' Server-control variant of FieldList: it needs no variable name, because the tag refers to
    ''' the field by name alone.
    ''' </summary>
    Function FieldTagList(ByVal Container As Renmenex.ContentUpdate.Container, ByVal Tab As String) As String
        ' Generiert <CU:CUField name="Fieldname" runat="server" />
        Dim CUField As Renmenex.ContentUpdate.Field
        FieldTagList = ""
        For Each CUField In Container.Fields
            ' Lines end in vbCrLf, unlike the inline lists, which end in vbCr via ETag.
            FieldTagList = FieldTagList & Tab & "<CU:CUField name=" & QT & CUField.ObjName & QT & " runat=" & QT & "server" & QT & " />" & vbCrLf
        Next

    End Function
    ''' <summary>
    ''' Same pattern as FieldList, but it reads each image's .tag. For example, container "News"
    ''' with image "Logo" gives &lt;%=News.Images("Logo").tag %&gt;.
    ''' </summary>
    Function ImageList(ByVal strContainer As String, ByVal Container As ContentUpdate.Container, ByVal Tab As String) As String
        Dim CUImage As Renmenex.ContentUpdate.Image
        ' Generiert <% =Container.Images("Fieldname").Tag %> 
        ImageList = ""
        For Each CUImage In Container.Images
            ImageList = ImageList & Tab & STag & "=" & strContainer & ".Images(" & QT & CUImage.ObjName & QT & ").tag " & ETag

        Next

    End Function
    ''' <summary>
    ''' Emits one self-closing CU:CUImage tag per image; called from ObjectSetTagList and from the
    ''' CUTag branch of ContainerGenerator.
    ''' </summary>
    Function ImageTagList(ByVal Container As ContentUpdate.Container, ByVal Tab As String) As String
        Dim CUImage As Renmenex.ContentUpdate.Image
        ' Generiert <CU:CUImage > 
        ImageTagList = ""
        For Each CUImage In Container.Images
            ImageTagList = ImageTagList & Tab & "<CU:CUImage name=" & QT & CUImage.ObjName & QT & " runat=" & QT & "server" & QT & " />" & vbCrLf

        Next

    End Function

    Function LinkTagList(ByVal Container As ContentUpdate.Container, ByVal Tab As String) As String
        Dim CULink As Renmenex.ContentUpdate.Link
        ' Generiert <CU:CULink name="link" runat="server">
        LinkTagList = ""
        For Each CULink In Container.Links
            LinkTagList = LinkTagList & Tab & "<CU:CULink name=" & QT & CULink.ObjName & QT & " runat=" & QT & "server" & QT & " />" & vbCrLf

        Next

    End Function
    ''' <summary>
    ''' Reads Container.DateFields and emits a CU:CUDate tag for each entry.
    ''' </summary>
    Function DateTagList(ByVal Container As ContentUpdate.Container, ByVal Tab As String) As String
        Dim CUDate As Renmenex.ContentUpdate.DateField
        ' Generiert <CU:CUDate name="date" runat="server">
        DateTagList = ""
        For Each CUDate In Container.DateFields
            DateTagList = DateTagList & Tab & "<CU:CUDate name=" & QT & CUDate.ObjName & QT & " runat=" & QT & "server" & QT & " />" & vbCrLf

        Next

    End Function
    ''' <summary>
    ''' Walks the same DateFields collection as DateTagList, so every date field yields both a
    ''' CUDate and a CUTime tag.
    ''' </summary>
    Function TimeTagList(ByVal Container As ContentUpdate.Container, ByVal Tab As String) As String
        Dim CUDate As Renmenex.ContentUpdate.DateField
        ' Generiert <CU:CUTime name="date" runat="server">
        TimeTagList = ""
        For Each CUDate In Container.DateFields
            TimeTagList = TimeTagList & Tab & "<CU:CUTime name=" & QT & CUDate.ObjName & QT & " runat=" & QT & "server" & QT & " />" & vbCrLf

        Next

    End Function

    ''' <summary>
    ''' Builds one CU:CUObjectSet with an ItemTemplate per object set, filled with tags for that
    ''' set's master container. Nested tags are indented one more vbTab per level.
    ''' </summary>
    Function ObjectSetTagList(ByVal Container As ContentUpdate.Container, ByVal Tab As String) As String
        Dim OS As Renmenex.ContentUpdate.ObjectSet
        ' Generiert <CU:CUObjectSet name="#Neuigkeiten">
        ObjectSetTagList = ""
        For Each OS In Container.ObjectSets
            ' The opening tag is not self-closed; the closing tag is written after the
            ' ItemTemplate.
            ObjectSetTagList = ObjectSetTagList & Tab & "<CU:CUObjectSet name=" & QT & OS.ObjName & QT & " runat=" & QT & "server" & QT & " >" & vbCrLf
            ObjectSetTagList = ObjectSetTagList & Tab & "<ItemTemplate>" & vbCrLf
            ' Each inner list is called with Tab & vbTab, so content sits one indent deeper than
            ' the enclosing CUObjectSet.
            ObjectSetTagList = ObjectSetTagList & FieldTagList(OS.GetMaster, Tab & vbTab)
            ObjectSetTagList = ObjectSetTagList & ImageTagList(OS.GetMaster, Tab & vbTab)
            ObjectSetTagList = ObjectSetTagList & FileTagList(OS.GetMaster, Tab & vbTab)
            ObjectSetTagList = ObjectSetTagList & LinkTagList(OS.GetMaster, Tab & vbTab)
            ObjectSetTagList = ObjectSetTagList & DateTagList(OS.GetMaster, Tab & vbTab)
            ObjectSetTagList = ObjectSetTagList & TimeTagList(OS.GetMaster, Tab & vbTab)
            ' Recursive call for object sets inside the master container. Recursion stops only
            ' when a master container has no object sets.
            ObjectSetTagList = ObjectSetTagList & ObjectSetTagList(OS.GetMaster, Tab & vbTab)
            ObjectSetTagList = ObjectSetTagList & Tab & "</ItemTemplate>" & vbCrLf
            ObjectSetTagList = ObjectSetTagList & Tab & "</CU:CUObjectSet>" & vbCrLf
        Next

    End Function

    ''' <summary>
    ''' Emits &lt;%=Container.Files("Name").tag %&gt; lines in the same format as ImageList.
    ''' </summary>
    Function FileList(ByVal strContainer As String, ByVal Container As Renmenex.ContentUpdate.Container, ByVal Tab As String) As String
        Dim CUFile As Renmenex.ContentUpdate.File
        ' Generiert <% =Container.Files("Filename").Tag %> 
        FileList = ""
        For Each CUFile In Container.Files
            FileList = FileList & Tab & STag & "=" & strContainer & ".Files(" & QT & CUFile.ObjName & QT & ").tag " & ETag
        Next

    End Function

    Function FileTagList(ByVal Container As Renmenex.ContentUpdate.Container, ByVal Tab As String) As String
        Dim CUFile As Renmenex.ContentUpdate.File
        ' Generiert <CU:CUFile name="Filename" runat="server" />
        FileTagList = ""
        For Each CUFile In Container.Files
            FileTagList = FileTagList & Tab & "<CU:CUFile name=" & QT & CUFile.ObjName & QT & " runat=" & QT & "server" & QT & " />" & vbCrLf
        Next

    End Function
    ''' <summary>
    ''' Generated code loops over the questions at runtime, so the block is needed only once. The
    ''' Exit For stops after the first question, giving one block if any questions exist and "" if
    ''' there are none.
    ''' </summary>
    Function QuestionList(ByVal strContainer As String, ByVal Container As ContentUpdate.Container, ByVal Tab As String) As String
        Dim Question As Renmenex.ContentUpdate.Question
        QuestionList = ""
        For Each Question In Container.Questions
            QuestionList = QuestionList & vbTab & STag & " For each Question in " & strContainer & ".Questions " & ETag
            ' ET instead of ETag keeps the question number and its text on one output line; the
            ' answer line below does the same for InputBox and Value.
            QuestionList = QuestionList & vbTab & Tab & STag & "=Question.QuestionNr " & ET & vbTab & STag & "=Question.Value " & ETag
            QuestionList = QuestionList & vbTab & Tab & STag & "For each Answer in Question.Answers  " & ETag
            QuestionList = QuestionList & vbTab & Tab & vbTab & STag & "=Answer.InputBox " & ET & vbTab & STag & "=Answer.Value" & ETag
            QuestionList = QuestionList & vbTab & Tab & STag & "Next " & ETag
            QuestionList = QuestionList & vbTab & STag & "Next " & ETag
            Exit For
        Next

    End Function

    ''' <summary>
    ''' The local CUPage shadows the class field, so only pages in Container.Pages are used here.
    ''' Each page yields an inline expression reading its .link.
    ''' </summary>
    Function PageList(ByVal strContainer As String, ByVal Container As Renmenex.ContentUpdate.Container, ByVal Tab As String) As String
        Dim CUPage As Renmenex.ContentUpdate.Page
        PageList = ""

        For Each CUPage In Container.Pages
            PageList = PageList & Tab & STag & "=" & strContainer & ".Pages(" & QT & CUPage.ObjName & QT & ").link " & ETag
        Next

    End Function
    ''' <summary>
    ''' Same as PageList, but it reads Container.ParentPages and emits ParentPages(...) references.
    ''' </summary>
    Function ParentPageList(ByVal strContainer As String, ByVal Container As Renmenex.ContentUpdate.Container, ByVal Tab As String) As String
        Dim CUPage As Renmenex.ContentUpdate.Page
        ParentPageList = ""

        For Each CUPage In Container.ParentPages
            ParentPageList = ParentPageList & Tab & STag & "=" & strContainer & ".ParentPages(" & QT & CUPage.ObjName & QT & ").link " & ETag
        Next

    End Function
    ''' <summary>
    ''' Emits a fixed form skeleton that reads everything at runtime from a container named
    ''' "Formular". Its action and button caption come from that container's "Form" fields, and one
    ''' caption/textbox pair is rendered per Formular field.
    ''' </summary>
    Function FormGen(ByVal Container As Renmenex.ContentUpdate.Container) As String
        Dim strReturn As String
        ' The Set statement binds Form to the field collection, so the Form("Action") and
        ' Form("Button") lookups below read those fields' values.
        strReturn = STag & "Set Form " & vbTab & "= Formular.Containers(" & QT & "Form" & QT & ").Fields" & ETag & vbCr
        strReturn = strReturn & "<Form method=" & QT & "post" & QT & " action=" & QT & STag & "=Form(" & QT & "Action" & QT & ").value" & ET & QT & "> " & vbCr
        strReturn = strReturn & STag & " For each Feld in Formular.Fields " & ETag
        strReturn = strReturn & vbTab & STag & "=Feld.Caption " & ET & STag & "=Feld.textbox()" & ETag
        strReturn = strReturn & STag & "Next" & ETag
        strReturn = strReturn & "<input type=" & QT & "submit" & QT & " value=" & QT & STag & "=Form(" & QT & "Button" & QT & ").value " & ET & QT & " >" & vbCr
        strReturn = strReturn & "</Form>" & vbCr
        Return strReturn
    End Function
    ''' <summary>
    ''' Appends to the class-level strCode and strCodeHead/strPageLoad rather than to locals, then
    ''' returns strCode. Callers assign the result back to strCode, so earlier content is kept
    ''' exactly once.
    ''' </summary>
    Function ContainerList(ByVal cuPage As Renmenex.ContentUpdate.Page, ByVal ProgLang As String, ByVal PageName As String) As String
        Dim d As Container
        ' Counts the containers of type "1" so the shared library tag is emitted only once, before
        ' the first placeholder.
        Dim ContainerID As Integer = 0
        For Each d In cuPage.Containers
            ' Containers whose ContainerType is "1" become placeholders and get no variable or
            ' field listing.
            If d.Properties("ContainerType").Value = "1" Then
                ContainerID = ContainerID + 1
                If ContainerID = 1 Then
                    strCode = strCode & "<CU:CULibrary runat=" & QT & "server" & QT & "  id=" & QT & "CULibrary" & QT & " ></CU:CULibrary>" & vbCrLf

                End If
                strCode = strCode & "<CU:CUPLACEHOLDER id=" & QT & d.ObjName & QT & " runat=" & QT & "server" & QT & " ></CU:CUPLACEHOLDER>" & vbCrLf


            Else

                ' Container
                strContainer = d.ObjName
                ' Declares a variable for the container in the chosen language. "CUTag" has no
                ' case here, so for tag output only the markup in strCode is produced.
                Select Case ProgLang
                    Case "VBScript"
                        strCodeHead = strCodeHead & " Set " & strContainer & " = Page.Containers(" & QT & strContainer & QT & ") " & vbCr
                    Case "VB"
                        strCodeHead = strCodeHead & "Dim " & strContainer & " as ContentUpdate.Container" & vbCr
                        strPageLoad = strPageLoad & vbTab & strContainer & " = " & PageName & ".Containers(" & QT & strContainer & QT & ") " & vbCr
                    ' The C# head and Page_Load lines already use square-bracket indexers; only
                    ' strCode goes through the bracket replacement below.
                    Case "C#"
                        strCodeHead = strCodeHead & "Renmenex.ContentUpdate.Container " & strContainer & ";" & vbCr
                        strPageLoad = strPageLoad & vbTab & strContainer & " = " & PageName & ".Containers[" & QT & strContainer & QT & "] ;" & vbCr
                End Select
                ' The container named "Formular" is rendered by FormGen instead of having its
                ' members listed.
                If strContainer <> "Formular" Then
                    '  LIST generieren
                    strCode = strCode & FieldList(strContainer, d, "")
                    ' Lists are built with an empty indent, so the container's own members sit at
                    ' column 0.
                    strCode = strCode & QuestionList(strContainer, d, "")
                    strCode = strCode & ImageList(strContainer, d, "")
                    strCode = strCode & FileList(strContainer, d, "")
                    strCode = strCode & PageList(strContainer, d, "")

                    Dim sd As ObjectSet
                    ' Each object set becomes a runtime loop over its containers. The loop
                    ' variable takes the master container's name, so the inner lists, built from
                    ' the master, name the right variable.
                    For Each sd In d.ObjectSets
                        ' ObjectSet Container
                        MasterContainer = sd.GetMaster
                        strSubContainer = MasterContainer.ObjName
                        Select Case ProgLang
                            Case "VBScript"
                                ' In VBScript the object set variable is assigned inside the same
                                ' <% ... block that StartGenerator closes after ContainerList
                                ' returns.
                                strCodeHead = strCodeHead & " Set " & sd.ObjName & " = " & strContainer & ".ObjectSets(" & QT & sd.ObjName & QT & ") " & vbCr
                                strCode = strCode & STag & " For each  " & strSubContainer & " in " & sd.ObjName & ".Containers " & ETag

                            Case "VB"
                                strCodeHead = strCodeHead & "Dim " & sd.ObjName & " as ContentUpdate.ObjectSet" & vbCr
                                strCodeHead = strCodeHead & "Dim " & strSubContainer & " as ContentUpdate.Container" & vbCr
                                strPageLoad = strPageLoad & vbTab & sd.ObjName & " = " & strContainer & ".ObjectSets(" & QT & sd.ObjName & QT & ") " & vbCr
                                strCode = strCode & STag & " For each  " & strSubContainer & " in " & sd.ObjName & ".Containers " & ETag
                            Case "C#"
                                strCodeHead = strCodeHead & "Renmenex.ContentUpdate.ObjectSet " & sd.ObjName & ";" & vbCr
                                strPageLoad = strPageLoad & vbTab & sd.ObjName & " = " & strContainer & ".ObjectSets[" & QT & sd.ObjName & QT & "] ;" & vbCr
                                ' The C# loop opens a brace inside a server block; the matching "
                                ' } " block is written by the second Select Case below.
                                strCode = strCode & STag & " foreach (Renmenex.ContentUpdate.Container " & strSubContainer & " in " & sd.ObjName & ".Containers ) {" & ETag

                        End Select
                        ' isMail must be set before ContainerList is called, which StartGenerator
                        ' does, or the StartTag/EndTag wrappers are skipped.
                        If isMail = True Then
                            ' Startcontainer
                            strCode = strCode & STag & "=" & strSubContainer & ".StartTag " & ETag

                        End If
                        strCode = strCode & FieldList(strSubContainer, MasterContainer, vbTab)
                        strCode = strCode & QuestionList(strSubContainer, MasterContainer, vbTab)
                        strCode = strCode & ImageList(strSubContainer, MasterContainer, vbTab)
                        strCode = strCode & FileList(strSubContainer, MasterContainer, vbTab)
                        strCode = strCode & PageList(strSubContainer, MasterContainer, vbTab)
                        strCode = strCode & ParentPageList(strSubContainer, MasterContainer, vbTab)
                        If isMail = True Then
                            strCode = strCode & STag & "=" & strSubContainer & ".EndTag " & ETag
                        End If

                        ' Closes the runtime loop opened above. "CUTag" matches neither Select
                        ' Case, so no loop is opened or closed for it.
                        Select Case ProgLang
                            Case "VBScript"
                                strCode = strCode & STag & " Next " & ETag
                            Case "VB"
                                strCode = strCode & STag & " Next " & ETag
                            Case "C#"
                                strCode = strCode & STag & " } " & ETag
                        End Select
                    Next
                    ' A blank line separates one container's output from the next.
                    strCode = strCode & vbCr
                Else
                    strCode = strCode & FormGen(d)

                End If
            End If
        Next
        ' Converts every ("...") into ["..."] in the whole of strCode. For example,
        ' .Fields("Title") becomes .Fields["Title"]. Any other text in strCode with an opening
        ' bracket next to a quote is converted too.
        If ProgLang = "C#" Then
            strCode = Replace(strCode, "(" & QT, "[" & QT)
            strCode = Replace(strCode, QT & ")", QT & "]")

        End If
        Return strCode
    End Function
    ''' <summary>
    ''' Builds the code for a full page. The chosen language sets the directives, the variable
    ''' declarations and the Page_Load shell, and ContainerList supplies the body; all parts then go
    ''' to CodeTextBox.
    ''' </summary>
    Sub StartGenerator(ByVal ProgLang As String)
        Dim PageName As String = "CUPage"
        Select Case ProgLang
            Case "VBScript"
                ' The VBScript head opens one <% block that stays open while ContainerList adds
                ' Set lines, and is closed by the ETag appended after the call.
                strCodeHead = STag & vbCr & " Response.Expires= 0" & vbCr

                'Mail
                If CUPage.ClassId = CUClass.Mail Then

                    ' Set before ContainerList runs so that object-set items get StartTag/EndTag
                    ' output.
                    isMail = True
                    strCodeHead = strCodeHead & " Set Page = Server.CreateObject(" & QT & "ContentUpdate.Mail" & QT & ")" & vbCr
                    ' Mail Code
                    strMailCode = strMailCode & "<!-- Log Bild -->" & vbCr
                    strMailCode = strMailCode & STag & "=Page.LogImage" & ETag & vbCr
                    strMailCode = strMailCode & "<!-- Link zum Profil -->" & vbCr
                    strMailCode = strMailCode & STag & "=Page.ProfileLink" & ETag & vbCr

                Else
                    ' Webseite
                    strCodeHead = strCodeHead & " Set Page = Server.CreateObject(" & QT & "ContentUpdate.Page" & QT & ")" & vbCr

                    ' A Survey variable is added only when the page's parent is a survey.
                    If CUPage.Parent.ClassId = CUClass.Survey Then
                        strCodeHead = strCodeHead & " Set Survey = Server.CreateObject(" & QT & "ContentUpdate.Survey" & QT & ")" & vbCr

                    End If

                End If
                ' VBScript has no strPageHead, so the output starts directly with strCodeHead.
                strCode = ContainerList(CUPage, ProgLang, PageName)
                strCodeHead = strCodeHead & ETag
            Case "VB"
                ' The page directive and the Renmenex import go into strPageHead, which is always
                ' shown, unlike strCodeHead and strPageLoad.
                strPageHead = STag & "@ Page Language="
                strPageHead = strPageHead & Chr(34) & "VB" & Chr(34) & " " & ETag
                strPageHead = strPageHead & STag & "@" & " Import Namespace=" & Chr(34) & "Renmenex" & Chr(34) & "  " & ETag
                strCodeHead = strCodeHead & "<script runat=" & QT & "server" & QT & " > " & vbCr
                strPageLoad = "Sub Page_Load(Src As Object, E As EventArgs)" & vbCr
                'Mail
                If CUPage.ClassId = CUClass.Mail Then

                    isMail = True
                    strCodeHead = strCodeHead & "Dim " & PageName & " as ContentUpdate.Mail " & vbCr
                    strPageLoad = strPageLoad & vbTab & PageName & " = new ContentUpdate.Mail()" & vbCr
                    ' Mail Code
                    strMailCode = strMailCode & "<!-- Log Bild -->" & vbCr
                    strMailCode = strMailCode & STag & "=" & PageName & ".LogImage" & ETag & vbCr
                    strMailCode = strMailCode & "<!-- Link zum Profil -->" & vbCr
                    strMailCode = strMailCode & STag & "=" & PageName & ".ProfileLink" & ETag & vbCr

                Else
                    ' Webseite
                    strCodeHead = strCodeHead & "Dim " & PageName & " as ContentUpdate.Page " & vbCr
                    strPageLoad = strPageLoad & vbTab & PageName & " = new ContentUpdate.Page()" & vbCr
                    If CUPage.Parent.ClassId = CUClass.Survey Then
                        strCodeHead = strCodeHead & "Dim Survey as ContentUpdate.Survey " & vbCr

                    End If

                End If
                ' ContainerList adds declarations to strCodeHead and assignments inside the
                ' Page_Load Sub opened above; the Sub and the script block are closed only after
                ' it returns.
                strCode = ContainerList(CUPage, ProgLang, PageName)
                strCodeHead = strCodeHead & vbCr
                strPageLoad = strPageLoad & "End Sub" & vbCr & vbCr & "</script>" & vbCr
            ' Tag output relies on the CUPage base class named in the directive, so Page_Load
            ' stays empty and no variables are declared.
            Case "CUTag"
                strPageHead = STag & "@ Page Language="
                strPageHead = strPageHead & Chr(34) & "VB" & Chr(34) & "   ClientTarget=" & Chr(34) & "uplevel" & Chr(34) & " Inherits=" & Chr(34) & "Renmenex.ContentUpdate.CUPage" & Chr(34) & "  " & ETag
                strCodeHead = strCodeHead & "<script runat=" & QT & "server" & QT & " > " & vbCr
                strPageLoad = "Sub Page_Load(Src As Object, E As EventArgs)" & vbCr
                ' The closing </script> lives in strPageLoad, so hiding the script section removes
                ' both the opening and the closing tag together.
                strPageLoad = strPageLoad & "End Sub" & vbCr & vbCr & "</script>" & vbCr
                strCode = ContainerList(CUPage, ProgLang, PageName)
            Case "C#"
                strPageHead = STag & "@ Page Language="
                strPageHead = strPageHead & Chr(34) & "C#" & Chr(34) & "  " & ETag
                strPageHead = strPageHead & STag & "@" & " Import Namespace=" & Chr(34) & "Renmenex" & Chr(34) & "  " & ETag
                strCodeHead = strCodeHead & "<script runat=" & QT & "server" & QT & " > " & vbCr
                ' The C# Page_Load brace opened here is closed after ContainerList has added its
                ' assignments.
                strPageLoad = "void Page_Load(object sender, System.EventArgs e)" & vbCr & "{" & vbCr
                'Mail
                If CUPage.ClassId = CUClass.Mail Then

                    isMail = True
                    strCodeHead = strCodeHead & "Renmenex.ContentUpdate.Mail " & PageName & ";" & vbCr
                    strPageLoad = strPageLoad & vbTab & PageName & " = new ContentUpdate.Mail();" & vbCr
                    ' Mail Code
                    strMailCode = strMailCode & "<!-- Log Bild -->" & vbCr
                    strMailCode = strMailCode & STag & "=" & PageName & ".LogImage" & ETag & vbCr
                    strMailCode = strMailCode & "<!-- Link zum Profil -->" & vbCr
                    strMailCode = strMailCode & STag & "=" & PageName & ".ProfileLink" & ETag & vbCr

                Else
                    strCodeHead = strCodeHead & "Renmenex.ContentUpdate.Page " & PageName & ";" & vbCr
                    strPageLoad = strPageLoad & vbTab & PageName & " = new Renmenex.ContentUpdate.Page();" & vbCr
                    ' Webseite
                    If CUPage.Parent.ClassId = CUClass.Survey Then
                        strCodeHead = strCodeHead & "Renmenex.ContentUpdate.Survey Survey;" & vbCr
                    End If
                End If
                strCode = ContainerList(CUPage, ProgLang, PageName)
                strCodeHead = strCodeHead & vbCr
                strPageLoad = strPageLoad & "}" & vbCr & vbCr & "</script>" & vbCr
        End Select

        ' Assignment rather than += discards any text posted back in the box before the parts are
        ' rebuilt.
        CodeTextBox.Text = strPageHead
        ' With ShowScript False, only the directives, the markup and any mail code remain.
        If ShowScript Then
            CodeTextBox.Text += strCodeHead
            CodeTextBox.Text += strPageLoad

        End If
        CodeTextBox.Text += strCode
        CodeTextBox.Text += strMailCode
    End Sub
    ''' <summary>
    ''' Builds a user-control skeleton for a single container: directives, script shell and member
    ''' listing. "VBScript" has no case here, so that choice yields only the shared head.
    ''' </summary>
    Sub ContainerGenerator(ByVal ProgLang As String)
        Dim PageName As String = "Container"
        Dim CUContainer As New Renmenex.ContentUpdate.Container
        ' A separate Container object is loaded with the page's id, because the member lists below
        ' need Container members such as Fields and Images.
        CUContainer.Load(CUPage.Id)
        ' Written before the Select Case, so every language gets the Renmenex import and an
        ' opening script tag in strCodeHead.
        strCodeHead += STag & "@ Import Namespace=" & Chr(34) & "Renmenex" & Chr(34) & "  " & ETag
        strCodeHead += "<script runat=" & QT & "server" & QT & " > " & vbCr
        Select Case ProgLang
            ' Tag output lists the container's members as server-control tags, with object sets
            ' expanded recursively.
            Case "CUTag"
                strPageHead = STag & "@ Control Language="
                strPageHead = strPageHead & Chr(34) & "VB" & Chr(34) & _
                " Inherits=" & Chr(34) & "Renmenex.ContentUpdate.CUControl" & Chr(34) & " " & ETag
                strPageLoad = "Sub Page_Load(Src As Object, E As EventArgs)" & vbCr
                strPageLoad = strPageLoad & "End Sub" & vbCr & vbCr & "</script>" & vbCr

                strCode += FieldTagList(CUContainer, "")
                strCode += ImageTagList(CUContainer, "")
                strCode += FileTagList(CUContainer, "")
                strCode += LinkTagList(CUContainer, "")
                strCode += DateTagList(CUContainer, "")
                strCode += TimeTagList(CUContainer, "")
                strCode += ObjectSetTagList(CUContainer, "")
            Case "VB"
                strPageHead = STag & "@ Control Language="
                strPageHead = strPageHead & Chr(34) & ProgLang & Chr(34) & _
                " Inherits=" & Chr(34) & "Renmenex.ContentUpdate.CUControl" & Chr(34) & " " & ETag
                strPageLoad = "Sub Page_Load(Src As Object, E As EventArgs)" & vbCr
                ' Run first so that its declarations and assignments land before Page_Load is
                ' closed two lines below. The generated code refers to the container through the
                ' name in PageName.
                strCode = ContainerList(CUPage, ProgLang, PageName)
                strCodeHead = strCodeHead & vbCr
                strPageLoad = strPageLoad & "End Sub" & vbCr & vbCr & "</script>" & vbCr

                ' Adds inline expressions for the loaded container's own members after whatever
                ' ContainerList produced.
                strCode = strCode & FieldList(PageName, CUContainer, "")
                strCode = strCode & QuestionList(PageName, CUContainer, "")
                strCode = strCode & ImageList(PageName, CUContainer, "")
                strCode = strCode & FileList(PageName, CUContainer, "")
                strCode = strCode & PageList(PageName, CUContainer, "")

            Case "C#"
                strPageHead = STag & "@ Control Language="
                strPageHead = strPageHead & Chr(34) & ProgLang & Chr(34) & _
                " Inherits=" & Chr(34) & "Renmenex.ContentUpdate.CUControl" & Chr(34) & " " & ETag
                strPageLoad = "void Page_Load(object sender, System.EventArgs e)" & vbCr & "{" & vbCr
                strCode = ContainerList(CUPage, ProgLang, PageName)
                strCodeHead = strCodeHead & vbCr
                strPageLoad = strPageLoad & "}" & vbCr & vbCr & "</script>" & vbCr

                strCode = strCode & FieldList(PageName, CUContainer, "")
                strCode = strCode & QuestionList(PageName, CUContainer, "")
                strCode = strCode & ImageList(PageName, CUContainer, "")
                strCode = strCode & FileList(PageName, CUContainer, "")
                strCode = strCode & PageList(PageName, CUContainer, "")
        End Select
        ' Output order matches StartGenerator; strMailCode stays empty here because no container
        ' branch fills it.
        CodeTextBox.Text = strPageHead
        If ShowScript Then
            CodeTextBox.Text += strCodeHead
            CodeTextBox.Text += strPageLoad

        End If
        CodeTextBox.Text += strCode
        CodeTextBox.Text += strMailCode
    End Sub

    ''' <summary>
    ''' Page_Load has already regenerated CodeTextBox on this postback, so the text written is the
    ''' freshly generated code for the current settings.
    ''' </summary>
    Private Sub WriteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WriteButton.Click
        ' Stores the chosen template path in the page's "Template" property, which Page_Load shows
        ' in TemplateTextBox on a first load.
        CUPage.Properties("Template").Value = TemplateTextBox.Text
        ' The path in the textbox is mapped through Server.MapPath, so a virtual path like
        ' ~/x.aspx resolves to a physical file.
        WriteToTemplate(Server.MapPath(TemplateTextBox.Text), CodeTextBox.Text)
    End Sub
    ''' <summary>
    ''' Appends the generated code to the end of an existing template by reading the whole file and
    ''' rewriting it. Nothing is written when the file does not exist.
    ''' </summary>
    Private Sub WriteToTemplate(ByVal filePath As String, ByVal strCUCode As String)
        Dim strTemplate As String = ""
        ' A missing file is skipped silently; no file is created and no message is shown.
        If System.IO.File.Exists(filePath) Then
            Dim reader As StreamReader = New StreamReader(filePath) ' default encoding = UTF8!
            strTemplate = strTemplate & reader.ReadToEnd
            reader.Close()
            ' The generated code goes after the template's existing content, never before or
            ' inside it.
            strTemplate = strTemplate & strCUCode
            ' StreamWriter with only a path writes UTF-8 without a byte-order mark.
            Dim writer As StreamWriter = New StreamWriter(filePath, False) ' neu
            writer.Write(strTemplate)
            writer.Close()

        End If
    End Sub

End Class
