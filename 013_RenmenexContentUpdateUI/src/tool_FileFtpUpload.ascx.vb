' Lets a user import images that were uploaded by FTP into a per-user folder, then moves them into
' a target folder with optional category tagging. InitFtp must run first: it creates the per-user
' folder, stores the folder, target path, relative path and list id in ViewState, and sets up the
' layout. SaveButton_Click reads those values back on the later postback and gathers the chosen
' categories through ReadCategories. It then filters, renames and moves each file, tags it with
' the categories, and adds a list entry when a list id was given. Every step appends an
' HTML-encoded line to LogDiv through WriteLog, and the count is shown at the end.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate

Partial Class tool_FileFtpUpload
    Inherits System.Web.UI.UserControl

    Private MaskLanguage As String
    Private CULabelling As Global.Renmenex.Labelling.Labelling
    ''' <summary>
    ''' Filled by ReadCategories during a save click and applied to each moved file by SetCategory;
    ''' since control fields are rebuilt per request, it only holds categories chosen in the current
    ''' postback.
    ''' </summary>
    Dim categories As New FileCategories

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Categories and labels are only bound on first load; on postbacks the repeater restores
        ' its items from ViewState.
        If Not IsPostBack Then
            InitCategoriesList()
            Labelling()
        End If
    End Sub

    Private Sub InitLabelling()
        ' Falls back to language id "0" when reading the identity's UI language throws.
        MaskLanguage = "0"

        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch ex As Exception

        End Try

        CULabelling = New Global.Renmenex.Labelling.Labelling(CInt(MaskLanguage))
    End Sub

    Private Sub Labelling()
        InitLabelling()
        NewCategoryLabel.Text = CULabelling.getString("NewCategoryLabel")
        SaveButton.Text = CULabelling.getString("SaveButton")
        CancelButton.Text = CULabelling.getString("CancelButton")
        ClientCancelButton.Value = CULabelling.getString("CancelButton")
        ' The URL comes from GetFtpURL, which builds the same encoded folder name that InitFtp
        ' creates on disk, so the text points the user at their own folder.
        HelpLiteral.Text = "Um Bilder hochzuladen, müssen Sie diese mit einem FTP-Client hochladen (z.B. Windows-Explorer). Die zu verwendende URL lautet: " & GetFtpURL() & " <br />Danach kann mit OK der Import gestartet werden."

        UploadTitle.InnerText = CULabelling.getString("ImagesUploadLabel")
        UploadTitleHeader.InnerText = CULabelling.getString("ImagesUploadLabel")
    End Sub

    Public Sub InitFtp(ByVal targetpath As String, ByVal listid As String, ByVal relativePath As String)
        'Lokales Verzeichnis
        Dim DBOwner As String = Utility.GetSettingValue("DBOwner") & Identity.Name
        ' The folder name is the "DBOwner" setting plus the identity name, Base64-encoded, so each
        ' user and database owner pair gets its own upload folder.
        DBOwner = Utility.Base64Encode(DBOwner)
        Dim dir As New DirectoryInfo(Utility.GetSettingValue("FileFtpPath") & DBOwner)
        If Not dir.Exists Then
            Dim templateDir As New DirectoryInfo(Utility.GetSettingValue("FileFtpPath") & "_Template")
            ' A new folder takes the access rules of the "_Template" folder, so permissions are
            ' set the same way for every user folder.
            dir.Create(templateDir.GetAccessControl)
        End If

        ' These values must survive until SaveButton_Click, which runs in a later request and
        ' reads all four keys back.
        ViewState.Add("directory", dir.FullName)
        ViewState.Add("targetpath", targetpath)
        ' Backslashes become forward slashes because this path is handed to the categories, while
        ' targetpath stays a file system path.
        ViewState.Add("relativepath", relativePath.Replace("\", "/"))
        ViewState.Add("listid", listid)

        ' A non-empty list id means the control runs inside a list view, so it uses the
        ' client-side cancel button and the compact header.
        If listid.Length > 0 Then
            CancelButton.Visible = False
            ClientCancelButton.Visible = True
            UploadCloseImage.Visible = False
            UploadFtpDiv.Attributes("class") = "PartL"
            UploadHeaderPart.Visible = False
            UploadTitleHeader.Visible = True
        Else
            CancelButton.Visible = True
            ClientCancelButton.Visible = False
            UploadHeaderPart.Visible = True
            UploadTitleHeader.Visible = False
        End If

        UploadFtpDiv.Visible = True
        LogDiv.Visible = False
        SaveButton.Visible = True
        LogDiv.InnerHtml = ""
        Labelling()
        ' Categories show only when the "ImageCategories" setting is "1", and for a list only if
        ' the master's image property "ImageCategories" is not "false".
        If Utility.GetSettingValue("ImageCategories") = "1" Then
            If listid.Length > 0 Then
                Dim os As New ObjectSet
                os.Load(CInt(listid))
                If os.GetMaster.Images(1).Properties("ImageCategories").Value.ToLower = "false" Then
                    CategoriesFieldSet.Visible = False
                End If
            End If
        Else
            CategoriesFieldSet.Visible = False
        End If
        UploadFtpPanel.Update()
    End Sub

    Private Sub InitCategoriesList()
        Dim cat As New FileCategories
        cat.Load()
        CategoriesList.DataSource = cat
        CategoriesList.DataBind()
    End Sub

    Protected Sub CategoriesList_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        ' Only data rows contain the checkbox and label, so header, footer and separator items are
        ' skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim box As HtmlControls.HtmlInputCheckBox = CType(e.Item.FindControl("CategoriesBox"), HtmlControls.HtmlInputCheckBox)
            Dim label As HtmlControls.HtmlGenericControl = CType(e.Item.FindControl("CategoryLabel"), HtmlControls.HtmlGenericControl)
            Dim cat As FileCategory = CType(e.Item.DataItem, FileCategory)
            box.Value = CStr(cat.ID)
            label.InnerText = cat.Bezeichnung
        End If
    End Sub

    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Dim sourcepath As New DirectoryInfo(ViewState("directory").ToString)
        Dim targetpath As String = ViewState("targetpath").ToString
        Dim relativepath As String = ViewState("relativepath").ToString
        Dim filename As String
        Dim listid As String = ViewState("listid").ToString
        Dim Counter As Integer = 0

        ' Categories are read before the loop so that every file moved below is tagged with the
        ' same set.
        ReadCategories()

        For Each file As FileInfo In sourcepath.GetFiles
            ' Extensions are compared lower-cased, so "Photo.JPG" passes; any other file type is
            ' deleted from the upload folder.
            If file.Extension.ToLower <> ".jpg" And file.Extension.ToLower <> ".jpeg" And file.Extension.ToLower <> ".bmp" And file.Extension.ToLower <> ".gif" And file.Extension.ToLower <> ".png" Then
                file.Delete()
                WriteLog("File " & file.Name & " gelöscht, da kein bild")
                Continue For
            End If
            ' A zero-byte file is treated as a failed FTP transfer, then deleted and logged.
            If file.Length < 1 Then
                file.Delete()
                WriteLog("Das Hochladen der Datei " & file.Name & " ist fehlgeschlagen")
                Continue For
            End If
            filename = CheckFilename(file.Name, targetpath)
            If filename <> file.Name Then
                WriteLog("Bild " & file.Name & " zu " & filename & " umbenannt")
            End If
            ' targetpath is joined to the name by plain concatenation, so it is expected to end
            ' with a path separator.
            file.MoveTo(targetpath & filename)
            SetCategory(relativepath & filename)

            If listid.Length > 0 Then
                CreateListEntry(Convert.ToInt32(listid), filename)
            End If
            Counter += 1
        Next

        LogDiv.Visible = True
        SaveButton.Visible = False
        ' The count is placed before the lines WriteLog already added, and all of them are wrapped
        ' in a "Log" fieldset.
        LogDiv.InnerHtml = "<fieldset><legend>Log</legend>" & Counter.ToString & " Bilder importiert<br />" & LogDiv.InnerHtml & "</fieldset>"

        ' Fields are not kept across postbacks, so the labelling object is rebuilt before the
        ' button texts are switched to "Close".
        InitLabelling()
        CancelButton.Text = CULabelling.getString("Close2Button")
        ClientCancelButton.Value = CULabelling.getString("Close2Button")
        UploadFtpPanel.Update()
    End Sub

    Private Sub CreateListEntry(ByVal listid As Integer, ByVal filename As String)
        Dim os As New ObjectSet
        ' A "lang" query value sets the language before the list loads, so the new entry is added
        ' in that language.
        If Request.QueryString("lang") IsNot Nothing Then
            os.LanguageCode = Convert.ToInt32(Request.QueryString("lang"))
        End If
        os.Load(listid)
        Dim con As Container
        con = os.AddEntry()
        con.ParentRelations(1).Status = RelationStatus.None
        con.Images(1).FileName = filename
    End Sub

    Private Function GetFtpURL() As String
        Dim DBOwner As String = Utility.GetSettingValue("DBOwner") & Identity.Name
        DBOwner = Utility.Base64Encode(DBOwner)
        Return Utility.GetSettingValue("FileFtpUrl") & DBOwner
    End Function

    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        UploadFtpDiv.Visible = False
        UploadFtpPanel.Update()
    End Sub

    Private Function CheckFilename(ByVal filename As String, ByVal path As String) As String
        Dim newfilename As String = filename
        Dim counter As Integer = 1

        Do
            Dim file As New FileInfo(path & newfilename)
            If file.Exists Then
                ' The counter goes into the original name before its last dot, not into the
                ' previous try: with "photo.jpg" and "photo1.jpg" already present, the result is
                ' "photo2.jpg".
                newfilename = filename.Insert(filename.LastIndexOf("."), counter.ToString)
                counter += 1
            Else
                Return newfilename
            End If
        Loop
    End Function

    Private Sub ReadCategories()
        ' A typed-in category is saved first and added to the set, so it also applies to this
        ' import.
        If NewCategoryTextBox.Text <> "" Then
            'Neue Kategorie in Datenbank anlegen
            Dim cname As New FileCategory With _
                            {.Bezeichnung = NewCategoryTextBox.Text, .Status = 1}
            cname.Save()
            categories.Add(cname)
            WriteLog("Kategorie " & cname.Bezeichnung & " erstellt")
        End If

        For Each ri As RepeaterItem In CategoriesList.Items
            Dim box As HtmlControls.HtmlInputCheckBox = CType(ri.FindControl("CategoriesBox"), HtmlControls.HtmlInputCheckBox)
            If box.Checked Then
                ' The checkbox value holds the category id that ItemDataBound wrote, and it is
                ' used to load the full category.
                Dim newCat As New FileCategory With _
                    {.ID = Convert.ToInt32(box.Value)}
                newCat.Load()
                categories.Add(newCat)
            End If
        Next
    End Sub

    Private Sub SetCategory(ByVal path As String)
        For Each cat As FileCategory In categories
            cat.SetCategory(path)
        Next
    End Sub

    Private Sub WriteLog(ByVal output As String)
        ' Entries contain file and category names taken from user input, so they are HTML-encoded
        ' before being added to the markup.
        LogDiv.InnerHtml += System.Web.HttpUtility.HtmlEncode(output) & "<br />"
    End Sub

    Protected Sub UploadCloseImage_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles UploadCloseImage.Click
        ' Does the same as CancelButton_Click: it hides the upload area and refreshes the update
        ' panel.
        UploadFtpDiv.Visible = False
        UploadFtpPanel.Update()
    End Sub
End Class
