' Resolves a File object for this panel and renders it as a property value, an embedded SWF
' player, or a link. During OnInit, getParentContainer walks up the control tree from the parent.
' It takes the file from the first CUContainer, CUControl or ObjectSet repeater item it finds, and
' otherwise loads the file directly by id or name. Name and Web must therefore be set before
' OnInit; a file can also be assigned later through the File property. Render reads mFile and
' passes it through ParseCssClass, GetPropertyValue and the two href builders, all of which assume
' Render has already checked that mFile is not Nothing.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.Utility
Imports Renmenex.Utility.CUSecurity
Imports Renmenex.BusinessLogic

''' <summary>
''' The CUFile control puts a Link to the File or Image to the Custom Literal. 
''' A 'Container' or 'Page' must be provided, or it must be used within a 'CUContainer'.
''' </summary>
Public Class CUFile
    Inherits System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' CUField is used here only for its AmpReplace call on written values and hrefs.
    ''' </summary>
    Private CUField As New CUField

    ''' <summary>
    ''' Filled by getParentContainer during OnInit or through the File property. While it stays
    ''' Nothing, Render writes no output at all.
    ''' </summary>
    Private mFile As File
    Private mTag As String
    Private mClass As String
    Private mTagClass As String
    Private mName As String
    Private mProperty As String = ""
    ''' <summary>
    ''' Default date culture; Render also restores this value if the property was set to an empty
    ''' string.
    ''' </summary>
    Private mDateCulture As String = "de-CH"
    Private mDateFormat As String = ""
    Private mHtmlID As String
    Private mTarget As String
    Private mFilehandler As String
    ''' <summary>
    ''' Set to True only when the file was taken from an ObjectSet master inside a repeater header
    ''' or footer.
    ''' </summary>
    Private IsMasterContainer As Boolean = False
    Dim mFlashViewer As Boolean = False
    Dim mPdfBrowser As Boolean = False
    ''' <summary>
    ''' Resolved from Web in getParentContainer. It is applied to the file only in the load-by-name
    ''' fallback, and only when greater than zero.
    ''' </summary>
    Private webId As Integer = 0
    Public Property Web As String
    ''' <summary>
    ''' Chooses between a plain and an encrypted file path in the PDF viewer URLs, and turns off the
    ''' encrypted handler link in Render.
    ''' </summary>
    Private mNoEncrypt As Boolean


    ''' <summary>
    ''' The file is resolved at init time, so declarative Name and Web values are already in place
    ''' but later changes to them have no effect.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
        getParentContainer()
    End Sub


    ''' <summary>
    ''' tries to get the Parent Page or Container
    ''' and load the File from there
    ''' </summary>
    Private Sub getParentContainer()
        ' Web is turned into an id first; a result of 0 or less leaves the loaded file's WebId
        ' untouched.
        webId = GetObjIdByNameOrId(Me.Web)
        Dim c As Control
        Dim cc As CUControl
        ' ff is replaced only when an ancestor supplies a Files collection; otherwise the Count
        ' check below decides whether a direct load follows.
        Dim ff As New Files
        Dim preview As Boolean = False
        Dim isLoadPage As Boolean = False
        ' Default language, overwritten only when the nearest CUControl has no container of its
        ' own.
        Dim languageId = GetDefaultLanguage()

        c = Me.Parent
        ' Without a Name nothing is resolved, so mFile stays Nothing unless the File property is
        ' assigned.
        If mName <> "" Then
            ' The first matching ancestor ends the walk. RepeaterItems whose parent is not a
            ' CUObjectSet are passed over, like any other control.
            While Not c Is Nothing
                If TypeOf c Is CUContainer Then
                    Dim cuc As CUContainer = CType(c, CUContainer)
                    ff = cuc.Container.Files
                    preview = cuc.Container.Preview
                    Exit While
                End If
                ' A CUControl ends the walk even without a container. In that case preview and
                ' language come from its page, and isLoadPage makes the direct load below apply
                ' them to the file.
                If TypeOf c Is CUControl Then
                    cc = CType(c, CUControl)
                    If Not (cc.Container Is Nothing) Then
                        ff = cc.Container.Files
                        preview = cc.Container.Preview
                    Else
                        preview = cc.CUPage.Preview
                        languageId = cc.CUPage.LanguageCode
                        isLoadPage = True
                    End If
                    Exit While
                End If
                'Check whether the control is inside a Repeater
                If TypeOf c Is RepeaterItem Then
                    Dim ri As RepeaterItem = CType(c, RepeaterItem)
                    If TypeOf ri.Parent Is CUObjectSet Then
                        ' Header and footer items have no data item of their own, so they use the
                        ' ObjectSet master's files. Data items use Containers(ItemIndex + 1), so
                        ' item 0 maps to Containers(1).
                        If ri.ItemType = ListItemType.Header Or ri.ItemType = ListItemType.Footer Then
                            'Is inside RepeaterHeader or Footer and uses Files from the ObjectSet.Master
                            ff = CType(CType(ri.Parent, CUObjectSet).ObjectSet.GetMaster, Obj).Files
                            IsMasterContainer = True
                        Else
                            'Uses the ObjectSet.Containers
                            ff = CType(CType(ri.Parent, CUObjectSet).Containers(ri.ItemIndex + 1), Obj).Files
                        End If
                        Exit While
                    End If
                End If
                c = c.Parent
            End While
            'Return the Files of the Container

            If ff.Count > 0 Then
                ' A numeric Name indexes the collection, for example "3" gives ff(3), while "logo"
                ' gives ff("logo"). Because IsNumeric accepts "3.5", CInt rounds that to ff(4).
                If IsNumeric(mName) Then
                    mFile = ff(CInt(mName))
                Else
                    mFile = ff(mName)
                End If
            End If

            ' kein container gefunden -> frei geladen
            If Not mFile Is Nothing AndAlso mFile.ObjName <> "" Then
            Else
                ' Fallback when nothing was found or the found file has no ObjName. An integer
                ' Name loads by id; any other Name, including "3.5", which Integer.TryParse
                ' rejects, loads by name within the resolved web.
                Dim intId As Integer = -1
                mFile = New File
                If Integer.TryParse(mName, intId) Then
                    mFile.Load(intId)
                    ' Only the load-by-id path copies the preview flag here; a load by name gets
                    ' it only through the isLoadPage branch below.
                    mFile.Preview = preview
                Else
                    If webId > 0 Then
                        mFile.WebId = webId
                    End If
                    mFile.LoadByName(mName)
                End If

                ' Applies the page's preview flag and language when the nearest CUControl had no
                ' container.
                If isLoadPage Then
                    mFile.Preview = preview
                    mFile.LanguageCode = languageId
                End If
            End If

        End If
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Assigning this after OnInit replaces the file resolved by getParentContainer.
    ''' </summary>
    Public Property [File]() As File
        Get
            Return mFile
        End Get
        Set(ByVal value As File)
            mFile = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the designer. Render is overridden without calling the base, so this value is
    ''' never written out; Class and TagClass style the output instead.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal value As String)
            MyBase.CssClass = value
        End Set
    End Property

    Public Property HtmlID() As String
        Get
            Return mHtmlID
        End Get
        Set(ByVal value As String)
            mHtmlID = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in lowercase, for example "DIV" becomes "div", and used as the wrapper element name
    ''' in Render.
    ''' </summary>
    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal value As String)
            mTag = value.ToLower
        End Set
    End Property

    Public Property Target() As String
        Get
            Return mTarget
        End Get
        Set(ByVal value As String)
            mTarget = value
        End Set
    End Property

    ''' <summary>
    ''' Handler page for file links. GetFileHandlerHref writes "GetFile.ashx" into this property
    ''' when it is empty, and that default stays on the control.
    ''' </summary>
    Public Property Filehandler() As String
        Get
            Return mFilehandler
        End Get
        Set(ByVal value As String)
            mFilehandler = value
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
    ''' When non-empty, Render writes only this property's value, optionally wrapped in Tag, instead
    ''' of a link.
    ''' </summary>
    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal value As String)
            mProperty = value
        End Set
    End Property

    Public Property [DateCulture]() As String
        Get
            Return mDateCulture
        End Get
        Set(ByVal value As String)
            mDateCulture = value
        End Set
    End Property

    Public Property [DateFormat]() As String
        Get
            Return mDateFormat
        End Get
        Set(ByVal value As String)
            mDateFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Class of the anchor element; ParseCssClass also accepts a "property." form here.
    ''' </summary>
    <System.ComponentModel.DefaultValue(""), _
    System.ComponentModel.Bindable(True), _
    System.ComponentModel.Category("Appearance")> _
    Public Property [Class]() As String
        Get
            Return mClass
        End Get
        Set(ByVal value As String)
            mClass = value
        End Set
    End Property

    ''' <summary>
    ''' Class of the Tag wrapper, resolved through ParseCssClass the same way as Class.
    ''' </summary>
    Public Property [TagClass]() As String
        Get
            Return mTagClass
        End Get
        Set(ByVal value As String)
            mTagClass = value
        End Set
    End Property

    ''' <summary>
    ''' When True and the file has a Src, Render writes an swfobject embed instead of a link.
    ''' </summary>
    Public Property [FlashViewer]() As Boolean
        Get
            Return mFlashViewer
        End Get
        Set(ByVal value As Boolean)
            mFlashViewer = value
        End Set
    End Property

    ''' <summary>
    ''' One of the four conditions the href builders require before they route a PDF to the viewer
    ''' page.
    ''' </summary>
    Public Property PDFBrowser() As Boolean

        Get
            Return mPdfBrowser
        End Get
        Set(ByVal value As Boolean)
            mPdfBrowser = value
        End Set
    End Property

    Public Property [NoEncrypt]() As Boolean
        Get
            Return mNoEncrypt
        End Get
        Set(ByVal value As Boolean)
            mNoEncrypt = value
        End Set
    End Property

#End Region

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' With no file, nothing is rendered, not even child controls.
        If Not mFile Is Nothing Then
            If mDateCulture = "" Then
                mDateCulture = "de-CH"
            End If
            If mProperty <> "" Then
                ' GetPropertyValue runs twice, once to test and once to write. An empty value also
                ' suppresses the wrapper tag.
                If GetPropertyValue() <> "" Then
                    If mTag <> "" Then
                        writer.WriteBeginTag(mTag)
                        If mTagClass <> "" Then
                            writer.WriteAttribute("class", ParseCssClass(mTagClass))
                        End If
                        writer.Write(HtmlTextWriter.TagRightChar)
                    End If
                    writer.Write(CUField.AmpReplace(GetPropertyValue()))
                    If mTag <> "" Then
                        writer.WriteEndTag(mTag)
                    End If
                End If
            Else
                'Create Link
                If mFile.Src <> "" Then
                    ' The Flash and link branches are both reached only when the file has a
                    ' non-empty Src.
                    If mFlashViewer Then
                        Dim swffilename As String = mFile.FileName
                        ' Removes the last four characters as the extension, for example
                        ' "manual.swf" becomes "manual". Names of four characters or fewer are
                        ' kept whole.
                        If mFile.FileName.Length > 4 Then
                            swffilename = mFile.FileName.Substring(0, mFile.FileName.Length - 4)
                        End If
                        ' Defaults are used unless the ViewerWidth or ViewerHeight property is
                        ' numeric.
                        Dim width As String = 800
                        Dim height As String = 500
                        Dim swffolder As String
                        ' Takes the first three characters of the active language name in
                        ' lowercase; a name shorter than three characters makes Substring throw.
                        Dim langAbbr As String = mFile.[Languages].ActiveLanguage.Name.Substring(0, 3).ToLower
                        'Current file path...depends on preview/live
                        If mFile.Preview Then
                            'In preview use the outputswfpath
                            If Not String.IsNullOrEmpty(mFile.Properties("OutputSwfPath").Value) Then
                                swffolder = AddFirstSlash(AddLastSlash(mFile.Properties("OutputSwfPath").Value))
                            Else
                                swffolder = AddFirstSlash(AddLastSlash(mFile.Properties("Templatepath").Value))
                            End If
                            ' In preview, the SWF folder comes from OutputSwfPath, or from
                            ' Templatepath when that is empty, and is prefixed with the web's
                            ' TemplateServer.
                            swffolder = mFile.Web.TemplateServer & swffolder
                        Else
                            If Not String.IsNullOrEmpty(mFile.Properties("LiveSwfPath").Value) Then
                                swffolder = AddFirstSlash(AddLastSlash(mFile.Properties("LiveSwfPath").Value))
                            Else
                                swffolder = AddFirstSlash(AddLastSlash(mFile.Properties("Path").Value))
                            End If
                            ' Live files use LiveSwfPath, or Path when that is empty, made
                            ' relative with a leading "..".
                            swffolder = ".." & swffolder
                        End If

                        If IsNumeric(mFile.Properties("ViewerWidth").Value) Then
                            width = mFile.Properties("ViewerWidth").Value
                        End If

                        If IsNumeric(mFile.Properties("ViewerHeight").Value) Then
                            height = mFile.Properties("ViewerHeight").Value
                        End If

                        writer.Write("<script type=""text/javascript"" src=""../js/swfobject.js""></script>")

                        writer.Write("<script type=""text/javascript"">")
                        writer.Write("var params = {};")
                        writer.Write("params.allowFullScreen = ""true"";")
                        writer.Write("var flashvars = {};")
                        writer.Write("flashvars.lang = """ & langAbbr & """;")
                        ' The embed call targets the element id "swf_" plus the file id, for
                        ' example "swf_42" for file 42, which matches the div written just after
                        ' the script.
                        writer.Write("swfobject.embedSWF(""" & swffolder & "" & swffilename & ".swf"", ""swf_" & mFile.Id & """, """ & width & """, """ & height & """, ""9.0.0"", ""expressInstall.swf"", flashvars, params);")
                        writer.Write("</script>")
                        writer.Write("<div id=""swf_" & mFile.Id & """>")
                        writer.Write("<p>If Flash Player is not installed in Client browser, this message will show</p>")
                        writer.Write("</div>")
                    Else
                        ' Link branch: the optional Tag wrapper is opened here, then the anchor.
                        If mTag <> "" Then
                            writer.WriteBeginTag(mTag)
                            If mTagClass <> "" Then
                                writer.WriteAttribute("class", ParseCssClass(mTagClass))
                            End If
                            writer.Write(HtmlTextWriter.TagRightChar)
                        End If
                        writer.WriteBeginTag("a")

                        ' The first matching case picks the href: a database-stored file in
                        ' preview uses the handler; a non-empty FileSecure uses the secure URL; a
                        ' set Filehandler with encryption allowed outside preview uses the
                        ' encrypted path; otherwise GetFileHref decides.
                        If mFile.FileStore = FileStoreStatus.DataBase AndAlso File.Preview Then
                            writer.WriteAttribute("href", GetFileHandlerHref)
                        ElseIf Not mFile.Properties("FileSecure").Value.Equals("") Then
                            ' Appends "?obj=" plus id, language and "Secure", joined by "~", to
                            ' the UrlFileSecure setting; for example, file 42 in language 1 gives
                            ' "?obj=42~1~Secure".
                            writer.WriteAttribute("href", CUSettings.__GetApplicationValue("UrlFileSecure") & "?obj=" & File.Id & "~" & File.LanguageCode & "~Secure")
                        ElseIf Not String.IsNullOrEmpty(Filehandler) AndAlso Not NoEncrypt AndAlso Not File.Preview Then
                            ' The path plus file name is encrypted with the HashKey setting and
                            ' URL-encoded, so the query carries the file id but not the plain
                            ' path.
                            writer.WriteAttribute("href", String.Format("{0}?file={1}&objId={2}", Filehandler, Me.Context.Server.UrlEncode(Renmenex.Utility.CUSecurity.__Encrypt(mFile.PathInfo.Path & mFile.FileName, Renmenex.Utility.CUSettings.__GetApplicationValue("HashKey"))), File.Id))

                        Else
                            writer.WriteAttribute("href", CUField.AmpReplace(GetFileHref))
                        End If
                        ' The title shows the legend, or the file type when there is no legend,
                        ' followed by the size, for example "PDF / 120 KB".
                        If mFile.Properties("Legend").Value = "" Then
                            writer.WriteAttribute("title", mFile.Properties("FileType").Value & " / " & mFile.Properties("size").Value & " KB")
                        Else
                            writer.WriteAttribute("title", mFile.Properties("Legend").Value & " / " & mFile.Properties("size").Value & " KB")
                        End If
                        If mClass <> "" Then
                            writer.WriteAttribute("class", ParseCssClass(mClass))
                        End If
                        If mHtmlID <> "" Then
                            writer.WriteAttribute("id", mHtmlID)
                        End If
                        If mTarget <> "" Then
                            writer.WriteAttribute("target", mTarget)
                        End If
                        writer.Write(HtmlTextWriter.TagRightChar)
                        writer.Flush()
                        ' Child controls or literal text become the link text. Otherwise the
                        ' legend is used, or, when there is none, the file name followed by
                        ' DisplayReferFilename for the cub file loaded from the templatepath and
                        ' filename properties.
                        If IsLiteralContent() OrElse HasControls() Then
                            RenderContents(writer)
                        Else
                            If mFile.Properties("Legend").Value <> "" Then
                                writer.Write(mFile.Properties("Legend").Value)
                            Else
                                writer.Write(mFile.FileName)
                                Dim loadedCubFile As New CubFile
                                loadedCubFile = LoadCubFile(mFile.Properties("templatepath").Value, mFile.Properties("filename").Value, mFile.FileStore)
                                'Even if we don't find a cubfile from the appfilepath we should try to
                                'find a cubFileName just in case that the preview.cub file is in another place from template path
                                'In preview TemplateServer-path is different from live App-Path
                                writer.Write(UtilCommon.DisplayReferFilename(loadedCubFile.FileName, loadedCubFile.ReferFileName))

                            End If
                        End If
                        ' Closes the anchor first and then the wrapper, mirroring the order in
                        ' which they were opened.
                        writer.WriteEndTag("a")
                        If mTag <> "" Then
                            writer.WriteEndTag(mTag)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves a "property." class against the file's properties; the prefix test ignores case,
    ''' and 9 is the length of "property.". For example, "property.Color:-box" with Color "red"
    ''' gives "red-box", "property.Color" gives "red", and any other string is returned unchanged.
    ''' </summary>
    Private Function ParseCssClass(ByVal cl As String) As String
        If cl.ToLower.StartsWith("property.") Then
            If cl.ToLower.IndexOf(":") > -1 Then
                Dim propertyname As String = cl.Substring(9, cl.IndexOf(":") - 9)
                Dim post As String = cl.Substring(cl.IndexOf(":") + 1)
                Return mFile.Properties(propertyname).Value & post
            Else
                Return File.Properties(cl.Substring(9)).Value
            End If
        Else
            Return cl
        End If
    End Function

    ''' <summary>
    ''' An empty FileName yields "" for every property, so Render then writes nothing. The property
    ''' name is matched case-insensitively; unmatched names are read from Properties as written.
    ''' </summary>
    Private Function GetPropertyValue() As String
        If mFile.FileName = "" Then
            Return ""
        End If
        Select Case mProperty.ToLower
            Case "src"
                Return mFile.Src
            Case "id"
                Return File.Id
            Case "objname", "name"
                Return File.ObjName
            Case "filename"
                Return mFile.FileName
            Case "path"
                Return mFile.Path
            Case "size"
                If mFile.Properties(mProperty).Value <> "" Then
                    ' The size is rounded to a whole number of KB, for example "12.6" gives "13
                    ' KB".
                    Return CInt(mFile.Properties(mProperty).Value).ToString & " KB"
                Else
                    Return ""
                End If
            ' The size is taken in KB, with 1000 KB counted as 1 MB. For example, 2345 becomes
            ' "2.345" and is cut to four characters, "2.34 MB", while 12345 gives "12.3 MB". The
            ' decimal separator follows the current culture, and an empty size makes CInt throw.
            Case "sizeformat"
                Dim size As Integer = CInt(mFile.Properties("size").Value)
                If size < 1000 Then
                    Dim str As String = CInt(mFile.Properties("size").Value).ToString
                    If str.Length > 4 Then str = str.Substring(0, 4)

                    Return str & " KB"
                Else
                    Dim str As String = (CInt(mFile.Properties("size").Value) / 1000.0).ToString
                    If str.Length > 4 Then str = str.Substring(0, 4)
                    Return str & " MB"
                End If
            Case "created"
                Dim dtfld As New DateField
                ' Formats the creation date with DateFormat and DateCulture through DateField.
                Return dtfld.ConvertDateCulture(File.Created, mDateFormat, mDateCulture)
            Case "date"
                If mFile.Properties("date").Value <> "" Then
                    Dim dtfld As New DateField
                    Return dtfld.ConvertDateCulture(mFile.Properties("date").Value, mDateFormat, mDateCulture)
                Else
                    Return ""
                End If
            ' A legend that is empty or only whitespace falls back to the file name.
            Case "legend" ' gets legend, or filename
                Dim legend As String = mFile.Properties(mProperty).Value
                If Not String.IsNullOrEmpty(legend) AndAlso legend.Trim <> "" Then
                    Return legend
                Else
                    Return mFile.FileName
                End If
            Case Else
                Return mFile.Properties(mProperty).Value
        End Select
    End Function

    ''' <summary>
    ''' Uses the PDF viewer only when all four hold: the PDFBrowser setting is on, UsePDFBrowser is
    ''' "true" or "1", the name ends in ".pdf" in any case, and this control's PDFBrowser is True.
    ''' Otherwise the link is the file's Src.
    ''' </summary>
    Private Function GetFileHref() As String

        If UtilCommon.IsSettingTrue("PDFBrowser") AndAlso (mFile.Properties("UsePDFBrowser").Value = "true" Or mFile.Properties("UsePDFBrowser").Value = "1") AndAlso mFile.FileName.LastIndexOf(".pdf", StringComparison.InvariantCultureIgnoreCase) = mFile.FileName.Length - 4 AndAlso Me.PDFBrowser Then
            ' The viewer is pdfviewer.aspx under the live path, unless Filehandler names another
            ' page there.
            Dim pdfViewer As Object = String.Format("{0}pdfviewer.aspx", mFile.Web.AbsoluteLivePath)
            If Not String.IsNullOrEmpty(Filehandler) Then
                pdfViewer = String.Format("{0}{1}", mFile.Web.AbsoluteLivePath, Filehandler)
            End If
            If mFile.Preview Then
                ' TrimEnd turns a root application path "/" into "", which gives
                ' "/tool/pdfpreview.aspx?id=...".
                Return String.Format("{2}/tool/pdfpreview.aspx?id={0}&langid={1}", mFile.Id, mFile.LanguageCode, HttpContext.Current.Request.ApplicationPath.TrimEnd("/"c))
            Else
                If mNoEncrypt Then
                    ' With NoEncrypt, the raw path goes into the query and no hashlog parameter is
                    ' added.
                    Return String.Format("{1}?file={0}&id={2}", Me.mFile.PathInfo.Path & mFile.FileName, pdfViewer, mFile.Id)
                Else
                    Return String.Format("{1}?file={0}&id={2}&hashlog={3}", Me.Context.Server.UrlEncode(Renmenex.Utility.CUSecurity.__Encrypt(mFile.PathInfo.Path & mFile.FileName, Renmenex.Utility.CUSettings.__GetApplicationValue("HashKey"))), pdfViewer, mFile.Id, Renmenex.Utility.CUSettings.__GetApplicationValue("PdfHashLog"))
                End If
            End If
        Else
            Return Me.File.Src
        End If
    End Function

    ''' <summary>
    ''' Render calls this only for database-stored files in preview. The PDF conditions match
    ''' GetFileHref; otherwise it returns a handler link such as "GetFile.ashx?obj=42".
    ''' </summary>
    Private Function GetFileHandlerHref() As String
        If UtilCommon.IsSettingTrue("PDFBrowser") AndAlso (mFile.Properties("UsePDFBrowser").Value = "true" Or mFile.Properties("UsePDFBrowser").Value = "1") AndAlso mFile.FileName.LastIndexOf(".pdf", StringComparison.InvariantCultureIgnoreCase) = mFile.FileName.Length - 4 AndAlso Me.PDFBrowser Then
            Dim pdfViewer As Object = String.Format("{0}pdfviewer.aspx", mFile.Web.AbsoluteLivePath)
            If Not String.IsNullOrEmpty(Filehandler) Then
                pdfViewer = String.Format("{0}{1}", mFile.Web.AbsoluteLivePath, Filehandler)
            End If
            If mFile.Preview Then
                Return String.Format("{2}/tool/pdfpreview.aspx?id={0}&langid={1}", mFile.Id, mFile.LanguageCode, System.Web.HttpContext.Current.Request.ApplicationPath.TrimEnd("/"c))
            Else
                If mNoEncrypt Then
                    ' Unlike GetFileHref, the NoEncrypt case here still URL-encodes the plain path
                    ' and adds the PdfHashLog value.
                    Return String.Format("{1}?file={0}&id={2}&hashlog={3}", Me.Context.Server.UrlEncode(mFile.PathInfo.Path & mFile.FileName), pdfViewer, mFile.Id, Renmenex.Utility.CUSettings.__GetApplicationValue("PdfHashLog"))
                Else
                    Return String.Format("{1}?file={0}&id={2}&hashlog={3}", Me.Context.Server.UrlEncode(Renmenex.Utility.CUSecurity.__Encrypt(mFile.PathInfo.Path & mFile.FileName, Renmenex.Utility.CUSettings.__GetApplicationValue("HashKey"))), pdfViewer, mFile.Id, Renmenex.Utility.CUSettings.__GetApplicationValue("PdfHashLog"))
                End If
            End If

        Else

            If String.IsNullOrEmpty(Filehandler) Then
                Filehandler = "GetFile.ashx"
            End If

            Return Filehandler & "?obj=" & Me.File.Id
        End If
    End Function

End Class
