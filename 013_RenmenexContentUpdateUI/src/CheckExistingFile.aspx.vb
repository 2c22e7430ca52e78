' Answers whether an uploaded file or image with a given name already exists in the item's
' template folder, writing a "-+-" delimited answer into txtTrueFalse. Page_Load builds a File
' from the image_id and lang query values and reads its templatepath property. It then strips the
' client path from the filename and asks CheckDisabled whether a disabled record matches.
' Database-stored files are looked up through DBFile; other items count as existing when the file
' is on disk or CheckExistedReferFile finds a visible record. For an existing image, a preview
' source and file name are added to the answer.
Imports System.Data
Imports System.Data.SqlClient
Imports CFileInfo

Partial Class CheckExistingFile
    Inherits System.Web.UI.Page
    Public File As File
    Public FileID As Integer = 0

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oUtilUI As New EditorControls.UtilityUI
        Dim filename As String
        Dim img As Image
        Dim nOK As Integer = 1
        Dim referFile As String
        ' Each answer holds four fields wrapped in sep: existence flag, preview source, file name
        ' and disabled flag, for example "-+-false-+- -+- -+-false-+-".
        Dim sep As String = "-+-"

        File = New File

        If Request.QueryString("image_id") <> "" Then
            FileID = Request.QueryString("image_id")
        End If

        If Request.QueryString("lang") <> "" Then
            File.LanguageCode = Request.QueryString("lang")
        End If

        ' With no positive image_id, the File keeps its default properties, including
        ' templatepath.
        If FileID > 0 Then
            File.Load(FileID)
        End If

        Dim templatepath As String = File.Properties("templatepath").Value

        Dim filepath As String = Server.MapPath(templatepath)

        filename = Request.QueryString("filename")
        ' LastIndexOf gives -1 when there is no backslash, so the whole name is kept;
        ' "C:\docs\a.pdf" becomes "a.pdf".
        filename = filename.Substring(filename.LastIndexOf("\") + 1)
        filename = Utility.ReplaceCharacter(filename)

        ' fn is the name used for the disk check and the disabled check, while filename is used
        ' for record lookups.
        Dim fn As String = UtilCommon.GetValidFilename(filename, IIf(File.ClassId = CUClass.Image, "img", "file"), True)
        referFile = templatepath & filename

        Dim isDisabled As String = CheckDisabled(File.ClassId, fn, templatepath)
        ' Database-stored files skip the disk check; only the DBFile search decides existence.
        If File.ClassId = CUClass.File AndAlso File.FileStore = FileStoreStatus.Database Then
            Dim dbFile As New DBFile
            dbFile.Path = templatepath
            dbFile.Filename = filename
            dbFile.Search()

            If dbFile.ID > 0 Then
                txtTrueFalse.Text = sep & "true" & sep & " " & sep & " " & sep & isDisabled & sep
            Else
                txtTrueFalse.Text = sep & "false" & sep & " " & sep & " " & sep & isDisabled & sep
            End If
        ElseIf (System.IO.File.Exists(filepath & fn) Or CheckExistedReferFile(templatepath, filename, File.ClassId, File.FileStore)) Then 'If reference file is not defined in file property
            ' Only the flag is written here; each branch below appends the remaining three fields.
            txtTrueFalse.Text = sep & "true" & sep
            If File.ClassId = CUClass.Image Then
                img = New Image
                img.Load(FileID)
                img.Width = 90
                img.Height = 70
                ' For names with non-ASCII characters, the stored name comes from the image
                ' record, falling back to fn.
                If UtilCommon.HaveNonASCIIChar(filename) Then
                    'Gets collapsed file name if have nonascii characters in file name
                    Dim cubImage As New CubImage
                    cubImage.LoadByReferFilePath(templatepath, filename)
                    If cubImage.ImageID > 0 Then
                        img.PreviewFileName = cubImage.FileName
                    Else
                        img.PreviewFileName = fn
                    End If
                Else
                    img.PreviewFileName = filename
                End If
                img.Preview = True
                img.WebId = Request.QueryString("webid")

                Dim strTag As String = img.Tag
                Dim strPicture As String = img.Src

                ' Values are HTML-encoded because they are written into page text.
                txtTrueFalse.Text &= Server.HtmlEncode(strPicture) & sep & Server.HtmlEncode(img.FileName) & sep & isDisabled & sep
            Else
                ' The leading sep leaves the preview field empty for non-image files.
                txtTrueFalse.Text &= sep & Server.HtmlEncode(filename) & sep & isDisabled & sep
            End If
        Else
            txtTrueFalse.Text = sep & "false" & sep & " " & sep & " " & sep & isDisabled & sep
        End If
    End Sub

    ''' <summary>
    ''' Returns "true" or "false" as text for direct use in the answer; any exception leaves
    ''' "false".
    ''' </summary>
    Private Function CheckDisabled(ByVal type As Integer, ByVal fileName As String, ByVal path As String) As String
        Dim objconnection As New SqlConnection(Utility.ConnString)
        Dim result As String = "false"
        Try
            objconnection.Open()
            Dim objCmd As SqlCommand

            ' Only the file procedure also receives FileStore; the image procedure gets folder and
            ' name alone.
            If type = CUClass.File Then
                objCmd = New SqlCommand("udsp_CU_Check_Cub_Files_Disabled", objconnection)
                Dim param As New SqlParameter
                param.ParameterName = "@FileStore"
                param.Value = File.FileStore
                objCmd.Parameters.Add(param)
            Else
                objCmd = New SqlCommand("udsp_CU_Check_Cub_Images_Disabled", objconnection)
            End If

            objCmd.CommandType = CommandType.StoredProcedure
            ' Slashes are trimmed at both ends, so "/images/" becomes "images".
            Dim newpath As String = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(path))

            Dim param2 As New SqlParameter
            param2.ParameterName = "@folder"
            param2.Value = newpath
            objCmd.Parameters.Add(param2)

            param2 = New SqlParameter
            param2.ParameterName = "@fileName"
            param2.Value = fileName
            objCmd.Parameters.Add(param2)

            Dim obj As Object
            obj = objCmd.ExecuteScalar()

            ' The answer is "true" only when the scalar is non-null and greater than zero.
            If Not Convert.IsDBNull(obj) And obj IsNot Nothing Then
                If Convert.ToInt32(obj) > 0 Then
                    result = "true"
                End If
            End If
        Catch ex As Exception

        Finally
            ' The connection is closed here whether or not the query succeeded.
            If Not objconnection Is Nothing And objconnection.State = ConnectionState.Open Then
                objconnection.Close()
                objconnection = Nothing
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns True only for an image or file record with a positive ID that is not hidden; any
    ''' other class ID returns False.
    ''' </summary>
    Private Function CheckExistedReferFile(ByVal templatepath As String, ByVal referFilename As String, ByVal classId As Integer, ByVal fileStore As FileStoreStatus) As Boolean
        Dim result As Boolean = False
        If classId = CUClass.Image Then
            Dim cubimage As New CubImage
            cubimage.LoadByReferFilePath(templatepath, referFilename)
            If cubimage.ImageID > 0 AndAlso cubimage.Hide = False Then
                result = True
            End If
        ElseIf classId = CUClass.File Then
            Dim cubFile As New CubFile
            cubFile.LoadByReferFilePath(templatepath, referFilename, fileStore)
            If cubFile.FileID > 0 AndAlso cubFile.Hide = False Then
                result = True
            End If
        End If

        Return result
    End Function
End Class
