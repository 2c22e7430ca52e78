Imports EnterpriseDT.Net.Ftp
Imports Ionic.Zip
Imports System.Web
Imports System.Web.UI.WebControls
Imports Renmenex.Labelling

''' <summary>
''' Every member is Shared and the class cannot be inherited. Callers use it only as a namespace of
''' helpers, and the single mutable field is the schema-check cache further down.
''' </summary>
Public NotInheritable Class UtilCommon


#Region "Constants"

    ''' <summary>
    ''' The pattern is anchored, so the whole string must be a tel: URI: an optional plus followed
    ''' by at least seven characters drawn from digits, spaces, parentheses and hyphens. "tel:+49
    ''' (0) 123-456" matches, while "tel:12345" fails because it has only five characters after the
    ''' prefix. The named groups attr and phonenumber let callers split the prefix from the number.
    ''' </summary>
    Public Const phoneNumberPattern = "^(?<attr>tel:)(?<phonenumber>(\+)?[\(\)\d\s-]{7,})$"
    ''' <summary>
    ''' This version is unanchored and is meant for searching inside markup. It needs href= with
    ''' either quote style, then tel:, then a digit, then seven or more allowed characters, so at
    ''' least eight characters in all. For example, href="tel:1234567" fails and href="tel:12345678"
    ''' matches.
    ''' </summary>
    Public Const phoneNumberPatternForTag = "(?<attr>href=['""]tel:)(?<phonenumber>(\+)?\d[\(\)\d\s-]{7,})"
    ''' <summary>
    ''' This is the same match, widened to the whole anchor element. It runs lazily from "&lt;a" to
    ''' the first "&lt;/a&gt;" after the number. Without a Singleline option the dots do not cross
    ''' line breaks, so an anchor split over several lines is not found.
    ''' </summary>
    Public Const phoneNumberPatternForTag_A = "<a(.+?)(?<attr>href=['""]tel:)(?<phonenumber>(\+)?\d[\(\)\d\s-]{7,}).+?</a>"

    Public Const phoneNumberEncryptionSeed = 17

    ' Directory pages (UtilDirectory): property names and the classes of their children.
    Public Const DIRECTORY_PAGE_FILE_PATH As String = "FilePath"
    Public Const DIRECTORY_PAGE_FILE_TEMPLATE_PATH As String = "FileTemplatePath"
    Public Const DIRECTORY_PAGE_FILE_PATH_FLEXIBLE_PROPERTY As String = "FilePathFlexible"
    Public Const DIRECTORY_PAGE_FILE_TEMPLATE_PATH_FLEXIBLE_PROPERTY As String = "FileTemplatePathFlexible"
    Public Const DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY As String = "DirectoryName"
    Public Const DIRECTORY_PAGE_DIRECTORY_AS_FILE_PROPERTY As String = "PageAsFileDirectory"
    Public Const DIRECTORY_PAGE_DELETE_TYPE_PROPERTY As String = "PageDeleteType"
    Public Const CONTAINER_TYPE_PROPERTY As String = "ContainerType"
    ''' <summary>
    ''' The ContainerType property holds text, so this marker is a string and comparisons against it
    ''' must be string comparisons, not numeric ones.
    ''' </summary>
    Public Const _CONTAINER_TYPE_PART_FILE_CONTAINER As String = "1"
    ''' <summary>
    ''' These class ids are copied from CUClass as constants, so they can be used where only
    ''' compile-time constants are allowed, such as Case labels.
    ''' </summary>
    Public Const _PAGE_OBJECT_CLASS_ID As Integer = CUClass.Page
    Public Const _CONTAINER_OBJECT_CLASS_ID As Integer = CUClass.Container
    Public Const _PART_OBJECT_CLASS_ID As Integer = CUClass.ObjectSet
    Public Const _FILE_OBJECT_CLASS_ID As Integer = CUClass.File

#End Region

#Region "Constant Setting"
    ''' <summary>
    ''' Default language setting
    ''' </summary>
    Public Const CU_DEFAULTLANGUAGE As String = "CUSettings.DefaultLanuage"
#End Region

#Region "Public Shared Methods"

    ''' <summary>
    ''' Get link type
    ''' </summary>
    Public Shared Function GetLinkType(strUrl As String) As Link.LinkType
        ' The phone check comes first, so a tel: URI is never mistaken for an email or web link.
        ' Passing Nothing makes Regex.IsMatch throw.
        If IsPhoneNumber(strUrl) Then
            Return Link.LinkType.PhoneNumber
        Else
            Dim start As Integer = strUrl.IndexOf("@")
            Dim [end] As Integer = strUrl.LastIndexOf(".")

            If (start > -1) AndAlso ([end] > -1) AndAlso (start < [end]) AndAlso (strUrl.IndexOf("://") = -1) Then
                Return Link.LinkType.Email
            Else
                If strUrl.Contains("http:") OrElse strUrl.Contains("https:") Then
                    Return Link.LinkType.Web
                Else
                    Return Link.LinkType.Unknown
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds class for rendering link icons
    ''' </summary>
    ''' <param name="className">Current css class</param>
    ''' <param name="Type">Link Type</param>
    Public Shared Function FormatClassNameForLinks(ByVal className As String, Type As Link.LinkType) As String
        ' Nothing is turned into an empty string so that the Contains checks and concatenations
        ' below cannot throw.
        If (className Is Nothing) Then
            className = String.Empty
        End If

        Dim newClass As String = String.Empty
        If Type = Link.LinkType.Email Then
            ' The check is a plain substring test. A class list that already has "iconmail" or
            ' "myicon" counts as having "icon", so no separate " icon" token is added. For
            ' example, "btn" with Email gives "btn icon iconmail".
            If Not className.Contains("icon") Then
                className &= " icon"
            End If

            newClass = " iconmail"
            If Not className.Contains(newClass) Then
                className &= newClass
            End If
        ElseIf Type = Link.LinkType.PhoneNumber Then
            ' When the DisablePhoneEncode setting is true or "1", phone links get no icon classes
            ' at all, and the incoming class is returned only trimmed.
            If Not UtilCommon.IsSettingTrue("DisablePhoneEncode") Then
                If Not className.Contains("icon") Then
                    className &= " icon"
                End If

                newClass = " iconphone"
                If Not className.Contains(newClass) Then
                    className &= newClass
                End If
            End If
        ElseIf Type = Link.LinkType.Web Then
            If Not className.Contains("icon") Then
                className &= " icon"
            End If

            newClass = " iconweblink"
            If Not className.Contains(newClass) Then
                className &= newClass
            End If
        End If

        ' Each added token starts with a space, so an empty input would start with one. Trimming
        ' turns " icon iconweblink" into "icon iconweblink".
        Return className.Trim()
    End Function

#Region "Locations"

    ''' <summary>
    ''' Check the database of UNDA can use ValueLookup
    ''' </summary>
    ''' <remarks>
    ''' 0: Not yet any supports
    ''' 1: The database upgraded profile - Type value lookup
    ''' 2: Upgrade script: update_value_lookup_to_obj_prop_value.sql
    ''' </remarks>
    Private Shared _NumberPropertyUpdate As Integer = Integer.MinValue

    ''' <summary>
    ''' The SQL counts two schema features: the function GetRootInheritingObject and the ValueLookup
    ''' column of OBJ_PROP_VALUE. It returns 0, 1 or 2, and only 2 means both exist. The count is
    ''' kept in the shared field, so the database is asked only until the first non-null answer.
    ''' </summary>
    Public Shared Function CheckUsingPropertyValueLookup() As Boolean
        ' Integer.MinValue is the "not asked yet" sentinel. A real count is always between 0 and
        ' 2, so the sentinel can never be confused with one.
        If _NumberPropertyUpdate = Integer.MinValue Then
            Dim sql As String = " DECLARE @ExistValueLookup INT " & vbCrLf &
                " SET @ExistValueLookup = 0 " & vbCrLf &
                " IF EXISTS ( " & vbCrLf &
                "       SELECT * " & vbCrLf &
                "       FROM   sys.objects " & vbCrLf &
                "       WHERE  OBJECT_ID = OBJECT_ID(N'[dbo].[GetRootInheritingObject]') " & vbCrLf &
                "              AND TYPE IN (N'FN', N'IF', N'TF', N'FS', N'FT') " & vbCrLf &
                " ) " & vbCrLf &
                " BEGIN" & vbTab & " " & vbCrLf &
                "    SET @ExistValueLookup = @ExistValueLookup + 1     " & vbCrLf &
                " END " & vbCrLf &
                "     " & vbCrLf &
                " IF EXISTS ( " & vbCrLf &
                "       SELECT * " & vbCrLf &
                "       FROM   INFORMATION_SCHEMA.COLUMNS " & vbCrLf &
                "       WHERE  table_name = 'OBJ_PROP_VALUE' " & vbCrLf &
                "              AND column_name = 'ValueLookup' " & vbCrLf &
                "   ) " & vbCrLf &
                " BEGIN" & vbTab & " " & vbCrLf &
                "    SET @ExistValueLookup = @ExistValueLookup + 1     " & vbCrLf &
                " END" & vbCrLf &
                " SELECT @ExistValueLookup"

            ' If the scalar comes back as Nothing, the field keeps its sentinel and the query runs
            ' again on the next call.
            Dim ver = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql)
            If ver IsNot Nothing Then
                _NumberPropertyUpdate = CInt(ver)
            End If
        End If

        ' The non-short-circuit And means the UsingValueLookup setting is read on every call, even
        ' when the schema count is not 2. Both conditions must hold for the result to be true.
        Return (_NumberPropertyUpdate = 2) And UtilCommon.IsSettingTrue("UsingValueLookup")
    End Function

    ''' <summary>
    ''' Check a string is phone number
    ''' </summary>
    Public Shared Function IsPhoneNumber(ByVal input As String) As Boolean
        ' A new Regex is built on every call. The anchored pattern means surrounding text makes
        ' the test fail, so "call tel:1234567" returns False.
        Dim Pattern As String = phoneNumberPattern

        Dim r As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(Pattern)
        Return r.IsMatch(input)
    End Function

    ''' <summary>
    ''' Removes all non-ASCII
    ''' </summary>
    Public Shared Function RemoveNonASCIIChar(ByVal value As String) As String
        ' The string is encoded to UTF-8 bytes and converted to an ASCII encoding whose
        ' replacement fallback is the empty string. Each non-ASCII character is therefore dropped
        ' instead of becoming '?', so "Café" becomes "Caf".
        Return System.Text.Encoding.ASCII.GetString( _
        System.Text.Encoding.Convert(System.Text.Encoding.UTF8, _
        System.Text.Encoding.GetEncoding(System.Text.Encoding.ASCII.EncodingName, _
        New System.Text.EncoderReplacementFallback(String.Empty), _
        New System.Text.DecoderExceptionFallback()), _
        System.Text.Encoding.UTF8.GetBytes(value)))
    End Function

    ''' <summary>
    ''' Display Refer FileName
    ''' if the originalName equals referName then doesn't display Refer FileName
    ''' </summary>
    ''' <param name="originalName">OriginalName</param>
    ''' <param name="referName">Refer FileName</param>
    ''' <returns>If the originalName equals referName returns empty</returns>
    Public Shared Function DisplayReferFilename(ByVal originalName As String, ByVal referName As String) As String
        ' In VB, a Nothing string compares equal to "", so a missing refer name gives "".
        ' Otherwise ("a.jpg", "b.jpg") gives " (b.jpg)", with the leading space so it can be
        ' appended straight after the original name.
        If referName <> "" And referName <> originalName Then
            Return String.Format(" ({0})", referName)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Trả về tên file hợp lệ khi lưu
    ''' </summary>
    Public Shared Function GetValidFilename(ByVal fileName As String, ByVal type As String, Optional ByVal ToLower As Boolean = True) As String
        'Bỏ phần mở rộng
        Dim strFileName As String = System.IO.Path.GetFileNameWithoutExtension(fileName)

        'Bỏ ký tự đặc biệt
        strFileName = UtilCommon.RemoveNonASCIIChar(Utility.ReplaceCharacter(strFileName, ToLower))
        ' At this point the extension has been removed and the base name has passed through
        ' Utility.ReplaceCharacter (lower-casing by default) and the ASCII filter. tryParseValue
        ' only receives the parse output for the numeric test below.
        Dim tryParseValue As Int64 = 0

        ' A base name made only of these punctuation characters is treated as empty. For example,
        ' "__--" triggers the generated name just like "" does.
        Dim charTrim() As Char = New Char() {"~"c, "!"c, "@"c, "#"c, "$"c, "%"c, "^"c, "&"c, "("c, ")"c, "-"c, "_"c, "+"c, "="c, "["c, "]"c, "{"c, "}"c, "."c, ","c}

        ' An empty or punctuation-only name is replaced by the DBOwner setting, the type and a
        ' timestamp, joined with underscores. The format indexes put the type between owner and
        ' time. The non-short-circuit Or evaluates both tests even when the first already holds.
        If strFileName = "" Or strFileName.Trim(charTrim) = "" Then
            strFileName = String.Format("{0}_{2}_{1}", Utility.GetSettingValue("DBOwner"), System.DateTime.Now.ToString("yyyyMMdd-HHmmss"), type)
        ElseIf Int64.TryParse(strFileName, tryParseValue) And (Utility.GetSettingValue("StopFileUploadRenaming") <> "1" And Utility.GetSettingValue("StopFileUploadRenaming").ToLower() <> "true") Then
            ' A name that is purely an Int64 number, such as "12345" from "12345.jpg", is renamed
            ' the same way unless StopFileUploadRenaming is "1" or "true" in any case. Digit
            ' strings too long for Int64 fail TryParse and are kept.
            strFileName = String.Format("{0}_{2}_{1}", Utility.GetSettingValue("DBOwner"), System.DateTime.Now.ToString("yyyyMMdd-HHmmss"), type)
        End If
        'Thêm phần mở rộng vào filename
        strFileName = strFileName + System.IO.Path.GetExtension(fileName)
        Dim tmpFileName As String
        If strFileName = fileName Then
            tmpFileName = fileName
        Else
            tmpFileName = strFileName
        End If

        ' From here the name includes its extension again. Only letters, digits, underscore and
        ' hyphen survive in the base name, and spaces are removed too. For example, "my
        ' file--.jpg" becomes "myfile--.jpg".
        tmpFileName = UtilCommon.RemoveSpecialCharactersOfFilename(tmpFileName)
        ' Runs of hyphens collapse to one, so "myfile--.jpg" becomes "myfile-.jpg".
        tmpFileName = UtilCommon.ReplaceMultiCharactersToOne(tmpFileName, "-"c)

        ' Leading hyphens are stripped, so a name that began with punctuation turned into hyphens
        ' does not start with '-'.
        Dim reg As New System.Text.RegularExpressions.Regex("^-*")
        tmpFileName = reg.Replace(tmpFileName, "")

        ' Trailing hyphens in the base name are removed while the extension is kept, which
        ' completes the example: "myfile-.jpg" becomes "myfile.jpg".
        tmpFileName = UtilCommon.RemoveAllCharactersAtEOfFilename(tmpFileName, "-"c)
        Return tmpFileName
    End Function

    ''' <summary>
    ''' Thay thế 2 hoặc nhiều hơn 2 ký tự đặc biệt bằng 1 ký thự đặc biệt trong tên file
    '''     Ví dụ: '__text' --> '_text'
    ''' </summary>
    Public Shared Function ReplaceMultiCharactersToOne(value As String, character As Char) As String
        ' The character goes into the pattern unescaped, so callers must pass one that is literal
        ' in a regex, as '-' and '_' are. For example, "a---b" with '-' gives "a-b". A character
        ' such as '.' would change the pattern's meaning.
        Dim oRegex As New System.Text.RegularExpressions.Regex(character & "{2,}")
        Return oRegex.Replace(value, character)
    End Function

    ''' <summary>
    ''' xóa ký tự đặc biệt trong tên file (neu co)
    ''' ko add vào Utility vì không muốn mọi người embed
    ''' </summary>
    Public Shared Function RemoveSpecialCharactersOfFilename(fileName As String, Optional includeRemoveSpaceCharacters As Boolean = True) As String
        ' Only the base name is filtered, and the extension from Path.GetExtension is reattached
        ' unchanged. "my file!.htm" gives "myfile.htm" by default, or "my file.htm" when spaces
        ' are kept. In that case only outer whitespace is trimmed.
        Dim strFileName As String = System.IO.Path.GetFileNameWithoutExtension(fileName)
        Dim extension As String = System.IO.Path.GetExtension(fileName)

        Dim pattern As String
        If includeRemoveSpaceCharacters Then
            pattern = "[^a-zA-Z_0-9-]" ' contains also removing space characters
        Else
            pattern = "[^a-zA-Z_0-9-\s]"
        End If

        Dim regex As New System.Text.RegularExpressions.Regex(pattern)
        strFileName = regex.Replace(strFileName, "")

        Return String.Format("{0}{1}", strFileName.Trim(), extension)
    End Function

    ''' <summary>
    ''' Xoa tat ca cac ky tu character tai cuoi filename
    ''' vi du 'filename-.htm' -> 'filename.htm'
    ''' </summary>
    ''' <param name="fileName">Ten file (full name)</param>
    ''' <param name="character">Ky tu can xoa</param>
    Public Shared Function RemoveAllCharactersAtEOfFilename(fileName As String, ByVal character As Char) As String
        ' The pattern "{character}*$" removes any run of the character at the end of the base
        ' name, so "name--.htm" becomes "name.htm". The character is not escaped, so the same rule
        ' as ReplaceMultiCharactersToOne applies.
        Dim strFileName As String = System.IO.Path.GetFileNameWithoutExtension(fileName)
        Dim extension As String = System.IO.Path.GetExtension(fileName)
        Dim reg As New System.Text.RegularExpressions.Regex(String.Format("{0}*$", character))
        strFileName = reg.Replace(strFileName, "")

        Return String.Format("{0}{1}", strFileName, extension)
    End Function


    ''' <summary>
    ''' tu tang ten file moi
    ''' </summary>
    ''' <param name="fullPath">duong dan file trung</param>
    ''' <param name="oldFileName">filename trung</param>
    ''' <returns>filename moi</returns>
    Public Shared Function MakeNewFileName(ByVal fullPath As String, ByVal oldFileName As String) As String
        ' The counter goes straight after the base name. If "a.jpg" and "a1.jpg" both exist, the
        ' loop tries "a1.jpg" and then returns "a2.jpg". The name must contain a '.', because
        ' Substring is given the index of the last dot.
        Dim newFileName As String = oldFileName
        ' A trailing separator is ensured so that plain concatenation with the file name forms a
        ' valid path.
        fullPath = Utility.AddLastSlash(fullPath)
        If System.IO.File.Exists(fullPath + oldFileName) Then
            Dim strTmp As String = oldFileName.Substring(0, oldFileName.LastIndexOf("."c))
            Dim strExt As String = oldFileName.Replace(strTmp + ".", "")
            Dim i As Int32 = 0
            Do
                i += 1
                newFileName = String.Format("{0}{1}.{2}", strTmp, i, strExt)
            Loop Until Not System.IO.File.Exists(fullPath + newFileName)
        End If
        Return newFileName
    End Function

    ''' <summary>
    ''' Check a string has UTF-8 characters
    ''' </summary>
    Public Shared Function HaveNonASCIIChar(ByVal value As String) As Boolean
        ' True whenever filtering changes the string, which means at least one character was
        ' outside ASCII.
        Return (value <> UtilCommon.RemoveNonASCIIChar(value))
    End Function

#End Region

#Region "Upload File"
    ''' <summary>
    ''' Tao doi tuong CubFile theo fileName.
    ''' Neu FileStore = db -> Load file theo field filename
    ''' Neu FileStore = file -> Load file theo field filepath
    ''' </summary>
    ''' <param name="tempPath">Duong dan ros or xml</param>
    ''' <param name="fileName">file path hoặc tên file</param>
    ''' <returns>Tra ve doi tuong CubFile</returns>
    Public Shared Function LoadCubFile(ByVal tempPath As String, ByVal fileName As String) As CubFile
        ' Each call creates its own CubFile, so loaded state is never shared between callers. How
        ' the name is resolved depends on CubFile.LoadByFilePath.
        Dim cubfile As New CubFile()
        cubfile.LoadByFilePath(tempPath, fileName)
        Return cubfile
    End Function

    ''' <summary>
    ''' Tao doi tuong CubFile theo fileName.
    ''' Neu FileStore = db -> Load file theo field filename
    ''' Neu FileStore = file -> Load file theo field filepath
    ''' </summary>
    ''' <param name="tempPath">Duong dan ros or xml</param>
    ''' <param name="fileName">file path hoặc tên file</param>
    ''' <param name="fileStore">DB or Local</param>
    ''' <returns>Tra ve doi tuong CubFile</returns>
    Public Shared Function LoadCubFile(ByVal tempPath As String, ByVal fileName As String, ByVal fileStore As FileStoreStatus) As CubFile
        ' Same as the two-argument overload, but the storage kind is passed explicitly instead of
        ' being left to LoadByFilePath.
        Dim cubfile As New CubFile()
        cubfile.LoadByFilePath(tempPath, fileName, fileStore)
        Return cubfile
    End Function
    ''' <summary>
    ''' Tao doi tuong CubImage theo fileName.
    ''' Neu FileStore = db -> Load file theo field filename
    ''' Neu FileStore = file -> Load file theo field filepath
    ''' </summary>
    ''' <param name="tempPath">Duong dan ros or xml</param>
    ''' <param name="fileName">file path hoặc tên file</param>
    Public Shared Function LoadCubImage(ByVal tempPath As String, ByVal fileName As String) As CubImage
        ' Same construction for images: a new CubImage per call, loaded by path and name.
        Dim cubimage As New CubImage()
        cubimage.LoadByFilePath(tempPath, fileName)
        Return cubimage
    End Function


    ''' <summary>
    ''' Delete preview images
    ''' </summary>
    ''' <param name="fullPath">Image folder</param>
    ''' <param name="sizeHistory">size history</param>
    ''' <param name="rootFileName">Root filename (If today.jpg, preview image is: today640x480.jpg,today120x100.jpg...)</param>
    Public Shared Sub DeleteCopiesImage(ByVal fullPath As String, ByVal sizeHistory As String, ByVal rootFileName As String)
        ' fullPath must not be empty, because its last character is read. A backslash is added so
        ' base name and size can be appended directly.
        If fullPath.Chars(fullPath.Length - 1) <> "\"c Then
            fullPath = fullPath + "\"
        End If
        ' rootFileName must contain a dot. ext keeps the dot, so "today.jpg" splits into "today"
        ' and ".jpg".
        Dim dotIndex As Integer = rootFileName.LastIndexOf("."c)
        Dim ext As String = rootFileName.Substring(dotIndex)
        Dim baseFileName As String = rootFileName.Substring(0, dotIndex)
        Dim has0x0 As Boolean = False
        Dim has90x70 As Boolean = False
        Dim has400x250 As Boolean = False
        ' sizeHistory is a comma-separated list of size suffixes, and each one names a copy such
        ' as "today640x480.jpg". Entries are not trimmed, so " 120x100" with a space never matches
        ' a file.
        Dim sizeHistoryArr As String() = sizeHistory.Split(","c)

        Dim fi As IO.FileInfo

        ' Every listed copy is deleted if it exists. The flags only record whether one of the
        ' three fixed sizes was already covered by the history.
        For Each size As String In sizeHistoryArr
            fi = New IO.FileInfo(fullPath & baseFileName & size & ext)
            If fi.Exists Then
                fi.Delete()
            End If
            If size = "0x0" Then
                has0x0 = True
            End If
            If size = "90x70" Then
                has90x70 = True
            End If
            If size = "400x250" Then
                has400x250 = True
            End If
        Next
        ' The 0x0, 90x70 and 400x250 copies are removed even when they are missing from the
        ' history. The flags prevent a second attempt for sizes already handled in the loop.
        If Not has0x0 Then
            fi = New IO.FileInfo(fullPath & baseFileName & "0x0" & ext)
            If fi.Exists Then
                fi.Delete()
            End If
        End If
        If Not has90x70 Then
            fi = New IO.FileInfo(fullPath & baseFileName & "90x70" & ext)
            If fi.Exists Then
                fi.Delete()
            End If
        End If
        If Not has400x250 Then
            fi = New IO.FileInfo(fullPath & baseFileName & "400x250" & ext)
            If fi.Exists Then
                fi.Delete()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cập nhật tên file của file hoặc ảnh khi chỉnh sửa page
    ''' </summary>
    ''' <param name="templatepath">Path</param>
    ''' <param name="fileName">Tên file mới</param>
    ''' <param name="referFilename">Tên file cũ</param>
    ''' <param name="class_id">0 là file, 1 là Image</param>
    Public Shared Sub UpdateObj_Prop_Value_FileName(ByVal templatepath As String, ByVal fileName As String, ByVal referFilename As String, ByVal class_id As Integer)
        ' The stored procedure renames references from the old name to the new one for the given
        ' folder and class, so pages that point at the file keep working after an edit.
        Dim objConnection As SqlClient.SqlConnection = Nothing
        Dim file As CubFile = Nothing
        ' Any failure, including a missing procedure, is logged and not passed on, so the
        ' callers' runs go on with the next file.
        Try
            objConnection = New SqlClient.SqlConnection(Utility.ConnString)
            Dim objCommand As SqlClient.SqlCommand = Utility.CreateCommand(objConnection, "udsp_CU_Update_Obj_Prop_Value_FileName")
            objConnection.Open()

            ' Outer slashes are stripped from the folder so it is passed in the form used for the
            ' @folder match, for example "/img/news/" becomes "img/news".
            templatepath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(templatepath))
            Utility.AddInputParameter(objCommand, "@folder", templatepath)
            Utility.AddInputStringParameter(objCommand, "@fileName", fileName)
            Utility.AddInputStringParameter(objCommand, "@referFileName", referFilename)
            Utility.AddInputParameter(objCommand, "@class_id", class_id)
            objCommand.ExecuteNonQuery()
        Catch ex As Exception
            DevLog.Write("UtilCommon.UpdateObj_Prop_Value_FileName", ex.Message)
        Finally
            If (objConnection IsNot Nothing) Then objConnection.Close()
        End Try
    End Sub

#End Region

#Region "Page Name"

    ''' <summary>
    ''' Building Page Name from user input
    ''' </summary>
    ''' <param name="pattern">ex: [Obj:Headline][Default:Untitled]</param>
    ''' <param name="pageObjectId">An objId is use to replace into [id]</param>
    Shared Function BuildPagename(ByVal pattern As String, ByVal fields As Fields, ByVal pageObjectId As Integer) As String
        ' An empty pattern returns an empty name at once, and no default or generated name is
        ' made. As a running example, take pattern "[Obj:Headline][Default:Untitled]" with page id
        ' 12.
        Dim pagename = String.Empty
        If pattern = "" Then Return pagename
        pagename = pattern
        'Gan gia tri mac dinh (phan bat dau cua pattern)
        If fields Is Nothing Then
            fields = New Fields()
        End If
        Dim extension As String = String.Empty
        ' The extension is taken from the last '.' in the pattern. A dot inside a placeholder, as
        ' in "[Obj:a.b]", would also be treated as the start of an extension.
        If pattern.LastIndexOf(".") > -1 Then
            extension = pattern.Substring(pattern.LastIndexOf("."c))
        End If
        ' Without an extension, ".htm" is appended to the working name but not to the pattern, so
        ' the example becomes "[Obj:Headline][Default:Untitled].htm".
        If String.IsNullOrEmpty(extension) Then
            pagename += ".htm"
        End If
        Dim defaultValue As String = String.Empty
        ' The search is case-insensitive, so "[default:x]" is also found. The copy runs from the
        ' tag to the end of the pattern.
        If pattern.IndexOf("[Default:", StringComparison.OrdinalIgnoreCase) > -1 Then
            defaultValue = pattern.Substring(pattern.IndexOf("[Default:", StringComparison.OrdinalIgnoreCase))
        End If
        ' The default text lies between "[Default:" and the first "]" after it, so the example
        ' yields "Untitled".
        If defaultValue <> String.Empty And defaultValue.IndexOf("]") > 0 Then
            defaultValue = defaultValue.Substring("[Default:".Length, defaultValue.IndexOf("]") - "[Default:".Length)
        ElseIf pattern.IndexOf("[Obj:", StringComparison.OrdinalIgnoreCase) < 0 Then
            defaultValue = pattern.Substring(0, pattern.Length - Integer.Parse(IIf(pattern.LastIndexOf(extension) >= 0, extension.Length, 0).ToString()))
            defaultValue = defaultValue.Replace("[id]", "")
            defaultValue = defaultValue.Trim("_"c, "-"c)
        End If

        '-----------------------------------------------------------
        'Tach cac obj tu pattern va thay vao
        '-----------------------------------------------------------
        Dim objRegexPattern As String = "([^\]\[]*)\[Obj:([^\]]*)\]" 'Tách lấy Obj và lấy giá trị truyền vào
        ' objRegex captures the literal text before each placeholder (group 1, containing no
        ' brackets) and the field name (group 2). Given "Top-[Obj:Headline]", group 1 is "Top-"
        ' and group 2 is "Headline".
        Dim defaultRegexPattern As String = "\[Default:([^\]]*)\]" 'Tách lấy giá trị Default truyền vào
        Dim objRegex As New System.Text.RegularExpressions.Regex(objRegexPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim defaultRegex As New System.Text.RegularExpressions.Regex(defaultRegexPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        Dim colResult As System.Text.RegularExpressions.MatchCollection = objRegex.Matches(pattern)
        For Each result As System.Text.RegularExpressions.Match In colResult
            Dim objName As String = result.Groups(2).Value
            Dim value As String = String.Empty

            ' The field's stored Value is HTML-decoded, its umlauts and special characters are
            ' replaced, and everything except letters, digits, underscore, hyphen and whitespace
            ' is removed. So "Hello World!" becomes "Hello World".
            Dim objField As Obj = fields.FindByObjName(objName)
            If objField IsNot Nothing Then
                value = System.Web.HttpUtility.HtmlDecode(objField.Properties("Value").Value)
                value = Utility.ReplaceCharacter(Utility.EditorReplaceUmlaut(value, True), False)
                Dim reg As New System.Text.RegularExpressions.Regex("[^a-zA-Z_0-9-\s]")
                value = reg.Replace(value, "").Trim()
            End If

            ' When the field is missing or cleans to empty, the whole match, including its literal
            ' prefix, is removed. When it has a value, the prefix is kept and every [Default:...]
            ' tag is dropped, because a real value now names the page.
            If String.IsNullOrEmpty(value) Then
                pagename = pagename.Replace(result.Value, value)
            Else
                pagename = pagename.Replace(result.Value, result.Groups(1).Value + value)
                pagename = defaultRegex.Replace(pagename, String.Empty)
            End If
        Next

        '-----------------------------------------------------------
        'thay [id] bang pageObjectId (nếu có)
        '-----------------------------------------------------------
        Dim idRegexPattern As String = "\[id\]"
        Dim idRegex As New System.Text.RegularExpressions.Regex(idRegexPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' "[id]" is replaced case-insensitively, so a pattern of just "[id]" gives "12.htm" for
        ' page 12. GetValidFilename later renames such a purely numeric name unless
        ' StopFileUploadRenaming is set.
        pagename = idRegex.Replace(pagename, pageObjectId.ToString())
        '-----------------------------------------------------------

        If pagename.IndexOf("[Default:", StringComparison.OrdinalIgnoreCase) > -1 Then
            pagename = "addnew-" + defaultRegex.Replace(pagename, IIf(defaultValue = String.Empty, Utility.UIdName(), defaultValue).ToString())
        Else
            ' Only names built from field values go through the umlaut and character replacement
            ' here. The addnew- name relies on GetValidFilename alone.
            pagename = Utility.ReplaceCharacter(Utility.EditorReplaceUmlaut(pagename, True), False)
        End If

        ' The final pass removes spaces and other disallowed characters, so "Hello World.htm"
        ' loses its space there. Because of the default ToLower argument it is also lower-cased
        ' via ReplaceCharacter.
        pagename = GetValidFilename(pagename, "file")

        Return pagename
    End Function

    ''' <summary>
    ''' Lay master Page
    ''' </summary>
    Shared Function GetMasterPage(ByVal obj As Page) As Obj
        ' A freshly built Obj is returned when no inheriting relation leads to a Page, so callers
        ' never receive Nothing. The first matching relation wins.
        Dim masterPage As New Obj()
        If obj.InheritingRelations.Count > 0 Then
            'Get master folder
            For Each r As Relation In obj.InheritingRelations
                If r.ParentObj.ClassId = CUClass.Page Then
                    masterPage = r.ParentObj
                    Exit For
                End If
            Next
        End If
        Return masterPage
    End Function

    ''' <summary>
    ''' Get object name of <Obj: objName> pattern
    ''' </summary>
    Shared Function GetTitleObjectName(ByVal pattern As String) As String
        Dim titleObjName = String.Empty
        ' Unlike BuildPagename, this search is case-sensitive and returns only the first
        ' placeholder. "[Default:x][Obj:Headline]" yields "Headline". A "]" must follow the tag,
        ' or Substring is given a negative length.
        If pattern.IndexOf("[Obj:") > -1 Then
            titleObjName = pattern.Substring(pattern.IndexOf("[Obj:"))
            titleObjName = titleObjName.Substring("[Obj:".Length, titleObjName.IndexOf("]") - "[Obj:".Length)
        End If
        Return titleObjName
    End Function

    ''' <summary>
    ''' Return the first parent object of class_id = 3 (Page)
    ''' </summary>
    ''' <returns>Return the first parent object of class_id = 3 (Page)</returns>
    Shared Function GetParentPageOfObj(ByVal childObj As Obj) As Obj
        ' The walk climbs Parent until it reaches an object whose ClassId is 0, which marks the
        ' end of the chain. It returns the first Page met, or a new empty Obj. childObj.Parent
        ' itself must not be Nothing.
        Dim parentObj As Obj = childObj.Parent

        Do While parentObj.ClassId <> 0
            If parentObj.ClassId = CUClass.Page Then Return parentObj
            parentObj = parentObj.Parent
        Loop

        Return New Obj()
    End Function

    ''' <summary>
    ''' Return parent pages of this field
    ''' </summary>
    ''' <returns>Return the first parent object of class_id = 3 (Page)</returns>
    Shared Function GetParentDetailPageOfObj(ByVal childField As Obj) As Pages
        ' Only the direct parent is examined. If it is a Container, its pages are returned;
        ' otherwise the result is an empty Pages collection.
        Dim parentContainer As Obj = childField.Parent
        If parentContainer.ClassId = CUClass.Container Then Return parentContainer.ParentPages

        Return New Pages()
    End Function

    ''' <summary>
    ''' Update parent page names
    ''' </summary>
    Shared Sub UpdateParentPagename(ByVal parentPages As Pages, ByVal fields As Fields)
        ' An empty field list leaves all names alone. When no pages are given, they are found from
        ' the first field's container.
        If fields Is Nothing Or fields.Count = 0 Then Return
        If parentPages Is Nothing OrElse parentPages.Count = 0 Then
            ' The Fields collection is indexed from 1, so fields(1) is the first field. Its parent
            ' container decides which detail pages are renamed.
            parentPages = GetParentDetailPageOfObj(fields(1))
        End If

        For Each parentPage As Page In parentPages
            For Each lang As Language In parentPage.Languages
                ' LanguageCode is switched for each language so that the filename property read
                ' and written below belongs to that language version.
                If parentPage.LanguageCode <> lang.Id Then
                    parentPage.LanguageCode = lang.Id
                End If

                ' Only names still carrying the "addnew-" prefix from BuildPagename are rebuilt.
                ' Once a page has a real name, later edits leave it alone.
                If Not parentPage.Properties("filename").Value.StartsWith("addnew-") Then Continue For
                Dim masterPage As Obj = UtilCommon.GetMasterPage(parentPage)
                Dim masterPageRelation As Relation = parentPage.GetRelationTo(masterPage.Id)

                ' A page whose relation to its master is Published keeps its name, so a live URL
                ' is not changed by editing a field.
                If masterPageRelation.Status = RelationStatus.Published Then Continue For
                'Update parent page name
                Dim patternValue As String = masterPage.Properties("filename").Value
                ' The master page's filename property holds the naming pattern. A page that is its
                ' own master is skipped so the pattern itself is never overwritten.
                If parentPage.Id <> masterPage.Id Then
                    parentPage.Properties("filename").Value = BuildPagename(patternValue, fields, parentPage.Id)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Display Validation on central or inline
    ''' </summary>
    ''' <returns>true: central; false: inline</returns>
    Shared Function DisplayValidationCentral(form As Obj) As Boolean
        If form.Containers.Count > 0 Then
            ' Containers are indexed from 1. The setting is read from a field of the form's first
            ' container and is true only for the exact text "1".
            Return form.Containers(1).Fields("DisplayValidationCentral").Value = "1"
        End If
        Return False
    End Function

    Shared Function DisplayJsValidationMessage(form As Obj) As Boolean
        ' Same rule as DisplayValidationCentral, reading the JsValidationMessage field of the
        ' first container.
        If form.Containers.Count > 0 Then
            Return form.Containers(1).Fields("JsValidationMessage").Value = "1"
        End If
        Return False
    End Function

#End Region

#Region "URL Builder"

    ''' <summary>
    ''' Build url from full url with applicationPath
    ''' </summary>
    ''' <param name="appPath">ApplicationPath</param>
    ''' <param name="fullUrl">Full Url</param>
    ''' <returns>Builded url with applicationPath</returns>
    Public Shared Function BuildUrlWithAppPath(ByVal appPath As String, ByVal fullUrl As String) As String
        ' The first character of appPath, expected to be "/", is dropped. appPath must have at
        ' least one more character, because an empty search text makes String.Replace throw. "%2f"
        ' is the URL-encoded slash for multi-segment paths.
        Dim customAppPath = appPath.Remove(0, 1)
        Dim customAppPathEncoding = customAppPath.Replace("/", "%2f")
        Dim newUrl = fullUrl
        Dim findPath As String = ""
        Dim correctApppath As Boolean = False
        ' Each case-insensitive occurrence is read in its actual casing and replaced by a "$$"
        ' marker. String.Replace is case-sensitive, so every copy in that casing is marked at
        ' once, and the loop repeats for any other casing.
        While newUrl.IndexOf(customAppPath, StringComparison.OrdinalIgnoreCase) > -1
            findPath = newUrl.Substring(newUrl.IndexOf(customAppPath, StringComparison.OrdinalIgnoreCase), customAppPath.Length)
            If Not customAppPath.Equals(findPath, StringComparison.Ordinal) Then
                correctApppath = True
            End If
            newUrl = newUrl.Replace(findPath, "$$")
        End While

        While newUrl.IndexOf(customAppPathEncoding, StringComparison.OrdinalIgnoreCase) > -1
            findPath = newUrl.Substring(newUrl.IndexOf(customAppPathEncoding, StringComparison.OrdinalIgnoreCase), customAppPathEncoding.Length)
            ' The flag is raised only when some occurrence differs from the expected casing. If
            ' every occurrence is already correct, the original URL is returned below unchanged.
            If Not customAppPathEncoding.Equals(findPath, StringComparison.Ordinal) Then
                correctApppath = True
            End If
            newUrl = newUrl.Replace(findPath, "$$")
        End While

        If correctApppath Then
            newUrl = newUrl.Replace("$$", customAppPath)
        Else
            newUrl = fullUrl
        End If

        Return newUrl
    End Function

#End Region

    ''' <summary>
    ''' Convert a string to string has charPerLine characters
    ''' </summary>
    Public Shared Function StringToMultiLine(value As String, charPerLine As Integer) As String
        ' The input is trimmed first. A result that fits in one line is padded to exactly
        ' charPerLine, so "abc" with width 5 gives "abc  ".
        value = value.Trim()
        If value.Length <= charPerLine Then
            Return value.PadRight(charPerLine, " "c)
        End If

        Dim result As New Text.StringBuilder()
        Dim line As String
        Do While value.Trim() <> ""
            ' The window is up to charPerLine characters. If it does not end at a space, the line
            ' is cut back to the last space inside it. A word longer than the width is kept whole
            ' up to its next space.
            line = value.Substring(0, IIf(value.Length >= charPerLine, charPerLine, value.Length))
            If Not line.EndsWith(" ") Then
                If line.LastIndexOf(" ") > 0 Then
                    line = line.Substring(0, line.LastIndexOf(" "))
                ElseIf value.IndexOf(" ") > 0 Then
                    line = value.Substring(0, value.IndexOf(" "))
                Else
                    line = value
                End If
            End If
            ' The rest of the text starts after the chosen line and is trimmed, so the space the
            ' break fell on is not carried to the next line.
            value = value.Substring(line.Length).Trim()
            If line.Length < charPerLine Then
                line = line.PadRight(charPerLine, " "c)
            End If

            ' Every line is padded to the width, and line breaks go only between lines. "the quick
            ' brown" with width 10 gives "the quick " and "brown     " joined by CRLF.
            If value.Trim() <> "" Then
                result.AppendLine(line)
            Else
                result.Append(line)
            End If
        Loop
        Return result.ToString()
    End Function
#End Region

#Region "Reader"
    ''' <summary>
    ''' Check column exists in reader
    ''' </summary>
    Public Shared Function IsExistedColumn(reader As IDataReader, columnName As String) As Boolean
        ' The schema table lists one row per result column, so the check works without reading any
        ' data rows and leaves the reader's position unchanged. Names are compared
        ' case-insensitively.
        Dim dtTable As DataTable = reader.GetSchemaTable()

        For index As Integer = 0 To dtTable.Rows.Count - 1
            If dtTable.Rows(index)("ColumnName").ToString().Equals(columnName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' This body is identical to the IDataReader overload. Overload resolution picks it for
    ''' SqlDataReader arguments.
    ''' </summary>
    Public Shared Function IsExistedColumn(reader As SqlClient.SqlDataReader, columnName As String) As Boolean
        Dim dtTable As DataTable = reader.GetSchemaTable()

        For index As Integer = 0 To dtTable.Rows.Count - 1
            If dtTable.Rows(index)("ColumnName").ToString().Equals(columnName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Function IsExistedColumn(row As DataRow, columnName As String) As Boolean
        ' A row is checked through the table that owns it, so every row of the same table gives
        ' the same answer.
        Return IsExistedColumn(row.Table, columnName)
    End Function

    ''' <summary>
    ''' This walks the column collection directly, comparing names case-insensitively, and needs no
    ''' reader.
    ''' </summary>
    Public Shared Function IsExistedColumn(table As DataTable, columnName As String) As Boolean

        For index As Integer = 0 To table.Columns.Count - 1
            If table.Columns(index).ColumnName.Equals(columnName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region "Page Control"

    ''' <summary>
    ''' Add sortindex for grid header
    ''' </summary>
    ''' <param name="link">Link button</param>
    ''' <param name="sortField">current link sort field</param>
    ''' <param name="currSortField">current sort field</param>
    ''' <param name="currSortDirection">Current sort direction</param>
    ''' <param name="headerText">Header text</param>
    Public Shared Sub MakeSortItem(ByVal link As LinkButton, ByVal sortField As String, ByVal currSortField As String, ByVal currSortDirection As String, ByVal headerText As String)
        ' Columns other than the current sort field always offer ASC and show no arrow. Clicking
        ' the current ascending column requests DESC, and clicking the current descending one
        ' requests ASC again.
        Dim sortDir As String = "ASC"
        Dim newHeaderText As String = headerText
        If currSortField.Equals(sortField, StringComparison.CurrentCultureIgnoreCase) Then
            If currSortDirection.Equals("ASC", StringComparison.CurrentCultureIgnoreCase) Then
                sortDir = "DESC"
                ' The span that marks an ascending column has sortdir "down" and id "asc"; the
                ' descending branch swaps both. Client-side styling keys off these attributes.
                newHeaderText += "<span sortdir=""down"" id=""asc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            Else
                newHeaderText += "<span sortdir=""up"" id=""desc"" class=""sortarrow"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
            End If
        End If
        link.Text = newHeaderText
        ' Field and direction are Base64-encoded before being joined with '|', so a field name
        ' containing '|' cannot break the split. "Name" ascending current gives
        ' Base64("Name")|Base64("DESC").
        link.CommandArgument = String.Format("{0}|{1}", Utility.Base64Encode(sortField), Utility.Base64Encode(sortDir))
    End Sub

#End Region

#Region "Default language"
    Public Shared Function GetDefaultLanguage() As Integer
        Dim lang As Integer = 0
        ' A missing or non-numeric defaultLanguage setting gives 0, because TryParse leaves 0 on
        ' failure.
        Integer.TryParse(Utility.GetSettingValue("defaultLanguage"), lang)
        Return lang
    End Function
    ''' <summary>
    ''' Update when change language
    ''' </summary>
    Public Shared Sub RefreshDefaultLanguage()
        Try
            ' Without a request context there is no application state to update, so nothing is
            ' done.
            If HttpContext.Current Is Nothing Then Exit Sub
            Dim defaultLanguage As Integer = 0
            Dim Sql As String = "select dbo.udfnc_DefaultLanguage()"
            ' A NULL from the database function makes CInt throw, and the exception is swallowed
            ' by the empty Catch, leaving the cache as it was.
            Dim defaultLang = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, Sql)
            If defaultLang IsNot Nothing Then defaultLanguage = CInt(defaultLang)
            Dim applicationDefaultLanguage As Integer = 0
            ' A missing cache entry counts as 0. If the database also says 0, nothing is refreshed
            ' and the key stays absent.
            If HttpContext.Current.Application(CU_DEFAULTLANGUAGE) IsNot Nothing Then
                applicationDefaultLanguage = CInt(HttpContext.Current.Application(CU_DEFAULTLANGUAGE))
            End If
            ' On a mismatch the key is removed first, so GetSettingDefaultLanguage sees it
            ' missing, queries again and caches the new value. For example, a cached 1 against a
            ' database value of 2 ends with 2 cached.
            If applicationDefaultLanguage <> defaultLanguage Then
                If HttpContext.Current.Application(CU_DEFAULTLANGUAGE) IsNot Nothing Then
                    HttpContext.Current.Application.Remove(CU_DEFAULTLANGUAGE)
                End If
                GetSettingDefaultLanguage()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The value comes from the application cache when present, or from the database function
    ''' otherwise. It is 0 with no request context, or when the lookup fails, which is logged.
    ''' </summary>
    Public Shared Function GetSettingDefaultLanguage() As Integer
        Dim defaultLanguage As Integer = 0
        Try
            If HttpContext.Current IsNot Nothing Then
                If HttpContext.Current.Application(CU_DEFAULTLANGUAGE) Is Nothing Then
                    Dim Sql As String = "select dbo.udfnc_DefaultLanguage()"
                    Dim defaultLang = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, Sql)
                    If defaultLang IsNot Nothing Then defaultLanguage = CInt(defaultLang)
                    ' The application state is locked only around the Add. The database query
                    ' before it runs unlocked, so two first requests may both query.
                    HttpContext.Current.Application.Lock()
                    HttpContext.Current.Application.Add(CU_DEFAULTLANGUAGE, defaultLanguage)
                    HttpContext.Current.Application.UnLock()
                Else
                    ' CInt converts the boxed value cached by the branch above back to an Integer.
                    defaultLanguage = CInt(HttpContext.Current.Application(CU_DEFAULTLANGUAGE))
                End If
            End If
        Catch ex As Exception
            DevLog.Write("UtilCommon.GetSettingDefaultLanguage()", ex.Message)
        End Try
        Return defaultLanguage
    End Function
#End Region

#Region "Get FileStore Setting"
    Public Shared ReadOnly Property IsSaveFileOnDB() As Boolean
        Get
            ' The FileStore setting is read on every access. Only "db", in any case and
            ' surrounding whitespace, means database storage; a missing setting means file
            ' storage.
            Dim fileStoreSetting = Utility.GetSettingValue("FileStore")
            If fileStoreSetting Is Nothing Then Return False
            Return (fileStoreSetting.Trim().ToLower() = "db")
        End Get
    End Property
#End Region
#Region "Individual Content"
    ''' <summary>
    ''' Update individual content
    ''' </summary>
    Public Shared Sub UpdateIndividualContent(deliveryId As Integer, objId As Integer, languageId As Integer, placeHolder As String, position As Integer,
                                              plainText As String, htmlText As String, updateStatus As UpdateIndividualContentStatus)
        ' A delivery id of zero or less makes the call a no-op, so callers can pass an unset id
        ' without checking.
        If deliveryId <= 0 Then Exit Sub
        ' The plain text is cleaned in a fixed order: umlauts replaced, div and br pairs and
        ' comments removed, lists turned to text, remaining breaks turned to newlines, other tags
        ' stripped and leading spaces trimmed. RemoveTags must come first because it only handles
        ' the raw markup.
        plainText = Utility.EditorReplaceUmlaut(plainText, True)
        plainText = UtilWysiwyg.ListToPlaintext(RemoveTags(plainText))
        plainText = UtilWysiwyg.BreakToNewline(plainText)
        plainText = UtilWysiwyg.EditorRemoveTags(plainText)
        plainText = UtilWysiwyg.TrimStartSpace(plainText)
        ' The HTML version gets only the umlaut replacement and keeps its markup.
        htmlText = Utility.EditorReplaceUmlaut(htmlText, True)

        ' The condition restricts which contacts the content applies to. An object with no
        ' allocation rules yields "", and "(1=1)" then lets every contact match.
        Dim condition = BuildConditionString(objId)
        If String.IsNullOrEmpty(condition) Then condition = "(1=1)"

        Dim objConnection As SqlClient.SqlConnection = Nothing
        Dim objCommand As SqlClient.SqlCommand = Nothing
        Try
            objConnection = New SqlClient.SqlConnection(Utility.ConnString)

            objCommand = Utility.CreateCommand(objConnection, "udsp_UpdateIndividualContent")
            Utility.AddInputParameter(objCommand, "@delivery_id", deliveryId)
            Utility.AddInputParameter(objCommand, "@obj_id", objId)
            Utility.AddInputParameter(objCommand, "@language_id", languageId)
            Utility.AddInputParameter(objCommand, "@placeholder", placeHolder)
            Utility.AddInputParameter(objCommand, "@position", position)
            Utility.AddInputParameter(objCommand, "@plaintext", plainText)
            Utility.AddInputParameter(objCommand, "@htmltext", htmlText)
            Utility.AddInputParameter(objCommand, "@IndividualContentStatus", updateStatus)
            ' A size of -1 sends the parameter as nvarchar(max), since a condition built from many
            ' rules can be long.
            Utility.AddInputParameter(objCommand, "@contactCondition", condition, SqlDbType.NVarChar, -1)

            ' The connection is opened only after all parameters are attached, and the Finally
            ' below closes it on both success and error.
            objConnection.Open()

            objCommand.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If objConnection IsNot Nothing Then objConnection.Close()
        End Try
    End Sub

    Public Shared Sub MapContactWithIndContent(objId As Integer, indContentId As Integer)
        ' This uses the same rule-to-condition translation and the same "(1=1)" fallback as
        ' UpdateIndividualContent, so mapping and content agree on which contacts match.
        Dim condition = BuildConditionString(objId)
        If String.IsNullOrEmpty(condition) Then condition = "(1=1)"

        Dim params(2) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@individualContent_id", indContentId)
        params(1) = New SqlClient.SqlParameter("@obj_id", objId)
        params(2) = New SqlClient.SqlParameter("@contactCondition", condition)

        Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_MapContactWithIndividualContent", params)
    End Sub

    ''' <summary>
    ''' build condition with rule for delivery individual.
    ''' </summary>
    Public Shared Function BuildConditionString(objId As Integer) As String
        '(contact.Output1 > 0) AND (contact.Output2='A')
        'OR (contact.Output3 < 0) AND (contact.Output4='D') AND contact.Output11=5
        Dim dsRules As New DataSet()
        ' The procedure returns the object's allocation rules with groupNumber, SQLFunction,
        ' ConditionField, TypeName and ConditionValue columns.
        Dim arParams(0) As SqlClient.SqlParameter
        arParams(0) = New SqlClient.SqlParameter("@obj_id", objId)
        dsRules = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_OBJ_Allocation_Get_Condition", arParams)
        Dim table As DataTable = dsRules.Tables(0)

        Dim result As New System.Text.StringBuilder()
        ' Rules of one group must be adjacent in the result set. The inner loop consumes a whole
        ' group and moves the outer counter past it, so a group appearing again later would start
        ' a separate OR term.
        For row As Integer = 0 To table.Rows.Count - 1
            Dim currRow As DataRow = table.Rows(row)
            If row > 0 Then
                ' Groups are ORed together, and AppendLine puts a line break after each OR.
                result.AppendLine(" OR ")
            End If

            Dim fieldIndex As Integer = 0
            Dim currentGroupNumber As String = currRow("groupNumber").ToString()
            ' For groups A, A, B: at row 0 the two A clauses are consumed (row goes to 2), B
            ' mismatches (row goes back to 1) and Next brings it to 2. Group B is then handled as
            ' the second term, so the output is "(a AND b)" OR "(c)".
            For condRow As Integer = row To table.Rows.Count - 1
                Dim condClause As DataRow = table.Rows(condRow)
                If currentGroupNumber = condClause("groupNumber").ToString() Then
                    If fieldIndex = 0 Then
                        result.Append("(")
                    Else
                        result.Append(" AND ")
                    End If


                    ' SQLFunction is a template in which [field] and [value] are replaced
                    ' case-insensitively, every occurrence. Given "= '[value]'", a field
                    ' contact.Output2 and value A, the clause is "contact.Output2 = 'A'".
                    Dim newCondValue As String = condClause("SQLFunction").ToString()
                    newCondValue = Replace(newCondValue, "[field]", condClause("ConditionField").ToString(), 1, -1, CompareMethod.Text)

                    Dim typeName = condClause("TypeName").ToString().ToLower()
                    Dim conditionField = condClause("ConditionField").ToString()

                    ' For dates, any quotes around [value] are removed because CONVERT supplies
                    ' them. Both sides are converted with style 104 (dd.mm.yyyy), so the stored
                    ' text and the rule value are compared as datetimes.
                    If typeName = "date" Then
                        If newCondValue.ToLower().IndexOf("'[value]'", StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                            newCondValue = Replace(newCondValue, "'[value]'", "[value]", 1, -1, CompareMethod.Text)
                        End If
                        newCondValue = Replace(newCondValue, "[value]", String.Format(" CONVERT(datetime, '{0}', 104)", condClause("ConditionValue").ToString().Replace("'", "''")), 1, -1, CompareMethod.Text)
                        conditionField = String.Format("CONVERT(DATETIME, {0}, 104)", conditionField)
                    ElseIf typeName = "number" Or typeName = "int" Then
                        If newCondValue.ToLower().IndexOf("'[value]'", StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                            newCondValue = Replace(newCondValue, "'[value]'", "[value]", 1, -1, CompareMethod.Text)
                        End If
                        newCondValue = Replace(newCondValue, "[value]", condClause("ConditionValue").ToString().Replace("'", "''"), 1, -1, CompareMethod.Text)

                        If typeName = "number" Then
                            conditionField = String.Format("cast(IIF(ISNUMERIC({0})=1,{1},0) AS NUMERIC(18,3))", conditionField, conditionField)
                        ElseIf typeName = "int" Then
                            conditionField = String.Format("cast(IIF(ISNUMERIC({0})=1,{1},0) AS int)", conditionField, conditionField)
                        End If
                    Else
                        ' Other types insert ConditionValue with single quotes doubled. Any quotes
                        ' must come from SQLFunction.
                        newCondValue = Replace(newCondValue, "[value]", condClause("ConditionValue").ToString().Replace("'", "''"), 1, -1, CompareMethod.Text)
                    End If
                    ' The clause is the converted field, a space and the filled template.
                    result.AppendFormat("{0} {1}", conditionField, newCondValue)
                    ' Each consumed clause advances the outer counter, so the outer loop does not
                    ' process that row again.
                    row = row + 1
                Else
                    ' The counter steps back one so that the outer Next lands exactly on the first
                    ' row of the next group.
                    row = row - 1
                    Exit For
                End If
                fieldIndex = fieldIndex + 1
            Next
            ' Each group's opening parenthesis, from its first clause, is closed here. An empty
            ' rule table returns "", and callers then substitute "(1=1)".
            result.AppendLine(")")
        Next

        Return result.ToString()
    End Function

    Public Shared Function EntryMatchAllCondition(objId As Integer, criteria As String) As Boolean
        'Criteria: Rules;Rules_;...
        'Results = -1;-1_
        Dim arrOrg As New ArrayList()
        ' Criteria are comma-separated and empty entries from ",," are dropped. Each entry is a
        ' hyphen-separated list of allocation ids, and a trailing "_" marks it as a group rule.
        arrOrg.AddRange(criteria.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries))

        Dim nonGroupRules As New ArrayList()
        Dim groupRules As New ArrayList()
        For Each tmp As String In arrOrg
            ' Every underscore is removed from a group entry, not just the trailing one. For
            ' example, "5-6,7_" gives ungrouped ["5-6"] and grouped ["7"].
            If tmp.EndsWith("_") Then
                groupRules.Add(tmp.Replace("_", ""))
            Else
                nonGroupRules.Add(tmp)
            End If
        Next

        'Get All Condition Group Rules
        Dim dtGroupRules As New DataTable() 'Table of Group Name
        dtGroupRules = GetAllConditionGroups(objId)

        'Get Rules Of Each Mng Contacts
        Dim sqlGetRules As String = "SELECT [OBJ_Allocation_id],ISNULL([fk_contact_id],0) AS [fk_contact_id], isnull([groupNumber],0) as [groupNumber] " & _
                    "FROM [OBJ_Allocation] where fk_obj_id = @obj_id"

        Dim dsRules As New DataSet()
        Dim arParams(0) As SqlClient.SqlParameter
        arParams(0) = New SqlClient.SqlParameter("@obj_id", objId)
        dsRules = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.Text, sqlGetRules, arParams)
        Dim dtRules As DataTable = dsRules.Tables(0)

        'Check with Condition Group
        Dim blFlag As Boolean = False
        For Each rowGroupName As DataRow In dtGroupRules.Rows
            Dim arFilteredCriteria As DataRow()
            ' The DataTable filter picks the object's allocation rows of this group. groupNumber
            ' is numeric, so the expression is "groupNumber=0" and similar.
            arFilteredCriteria = dtRules.Select("groupNumber=" & rowGroupName("groupNumber").ToString())
            ' Group 0 is compared with the underscore-marked entries, and every other group with
            ' the unmarked ones. The object matches as soon as any group matches completely.
            If rowGroupName("groupNumber").ToString() = "0" Then
                blFlag = CompareListAndRows(groupRules, arFilteredCriteria)
            Else
                blFlag = CompareListAndRows(nonGroupRules, arFilteredCriteria)
            End If

            If blFlag Then Exit For
        Next

        Return blFlag

    End Function

    Private Shared Function GetAllConditionGroups(objId As Integer) As DataTable
        ' NULL group numbers are read as 0, the same as in the rules query, so ungrouped rows fall
        ' into group 0 in both.
        Dim sqlAllGroupName As String = "SELECT distinct isnull([groupNumber],0) as [groupNumber] " & _
            "FROM [OBJ_Allocation] WHERE (fk_obj_id = @obj_id)"

        Dim dsGroupNames As New DataSet()
        Dim arParams(0) As SqlClient.SqlParameter
        arParams(0) = New SqlClient.SqlParameter("@obj_id", objId)
        dsGroupNames = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.Text, sqlAllGroupName, arParams)

        Return dsGroupNames.Tables(0)
    End Function

    Private Shared Function CompareListAndRows(previewCriteria As ArrayList, dataCriteriaRows() As DataRow) As Boolean
        ' Counts must be equal and non-zero. With ["5-6"] against rows 5 and 6 the counts are 1
        ' and 2, so the result is False. With ["5","6"] the counts are equal and both rows are
        ' then looked up.
        If previewCriteria.Count = 0 Or dataCriteriaRows.Length = 0 Or (previewCriteria.Count <> dataCriteriaRows.Length) Then
            Return False
        End If

        ' Each database row's allocation id must appear in some entry's hyphen-separated ids, and
        ' one missing id fails the whole group. Two rows may be satisfied by the same entry.
        For Each dbRowData As DataRow In dataCriteriaRows
            Dim blFlag As Boolean = False
            For Each strCriteria As String In previewCriteria
                blFlag = False
                Dim tmpArray As String() = strCriteria.Split("-".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                If Array.IndexOf(tmpArray, dbRowData("OBJ_Allocation_id").ToString()) >= 0 Then
                    blFlag = True
                    Exit For
                End If
            Next

            If Not blFlag Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Removes <div /> tag
    ''' html agility doesn't work with soft break
    ''' </summary>
    Public Shared Function RemoveTags(ByVal text As String) As String
        Dim reg As New System.Text.RegularExpressions.Regex("</*div[^>]*>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        text = reg.Replace(text, "")
        reg = Nothing
        'we replace <br/> with \r\n
        Dim regBr As New System.Text.RegularExpressions.Regex(vbCrLf & "<br/>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        text = regBr.Replace(text, vbCrLf)

        'Remove CU Comments
        Dim regCommented As New System.Text.RegularExpressions.Regex("<![ \r\n\t]*(--.*--[ \r\n\t]*)\>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        text = regCommented.Replace(text, "")
        regCommented = Nothing

        Return text
    End Function

    ''' <summary>
    ''' Check newsletter having individual content
    ''' </summary>
    Public Shared Function HasIndividualContent(newsletterID As String) As Boolean
        Dim params(0) As SqlClient.SqlParameter
        ' The newsletter id goes through as a string parameter. The procedure's scalar is parsed
        ' as an Integer, and any positive value means individual content is on.
        params(0) = New SqlClient.SqlParameter("@obj_id", newsletterID)
        Dim result = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_NL_Get_IndividualContent_Setting", params)
        Dim valueIndividual As Integer = Integer.Parse(result.ToString())
        Return valueIndividual > 0
    End Function

    ''' <summary>
    ''' es werden verschiedene Ersetzungen rückgängig gemachet
    ''' </summary>
    Public Shared Function ToShortURL(text As String, server As String, plaintext As Boolean, _deliveryID As Integer) As String
        Dim tmp As String
        Dim i As Boolean
        Dim j As Integer
        Dim k As Integer
        Dim g As String = ""
        Dim hasWhiteSpace As Boolean = False
        Dim onlyLinkText As Boolean = False
        Dim tgtSpace As Integer

        Dim pos3 As Integer
        Dim pos1 As Integer
        Dim linkText As String
        Dim URL_key As Boolean
        Dim bemerk As String = ""
        ' Nothing is treated as empty, so the loop below simply finds no link.
        If text Is Nothing Then text = ""
        ' Root-relative src attributes, in single-quoted and unquoted form, are prefixed with the
        ' server address so images still load from outside the site.
        text = Replace(text, "src='/", "src='" & server & "/")
        text = Replace(text, "src=/", "src=" & server & "/")
        text = Replace(text, "https://", "http://@@")
        i = False
        j = 1

        'Hacking for using ShortUrl
        URL_key = False
        ' A non-empty ShortUrl setting switches from dr.aspx tracking links to short keys stored
        ' in NL_SHORTURL and resolved by rd.aspx. Plain-text links are rewritten only in short-key
        ' mode.
        If Not Utility.GetSettingValue("ShortUrl") = "" Then URL_key = True
        ' Positions are 1-based because InStr and Mid are used. The loop stops when no further
        ' link is found or the position passes the end of the text.
        While Not (i Or j >= Len(text))
            If Not plaintext Then
                'html
                j = InStr(j, text, "href=""http://", CompareMethod.Text)
                j = j + 5
            Else
                'plaintext
                j = InStr(j, text, "http://", CompareMethod.Text)
            End If
            If j > 5 Then
                ' The link ends at the nearest following space or double quote, and also at a CR
                ' in plain text; otherwise it runs to the end of the text. In HTML the captured
                ' text starts with the opening quote.
                k = text.Length
                Dim tmp1 = InStr(j + 1, text, " ", CompareMethod.Binary)
                Dim tmp2 = InStr(j + 1, text, Chr(34), CompareMethod.Binary)
                Dim tmp3 = InStr(j + 1, text, vbCr, CompareMethod.Binary)

                If tmp1 < k And tmp1 > 0 Then k = tmp1
                If tmp2 < k And tmp2 > 0 Then k = tmp2
                If plaintext Then
                    If tmp3 < k And tmp3 > 0 Then k = tmp3
                End If

                tmp = Mid(text, j, k - j)

                Try
                    g = ""
                    hasWhiteSpace = False
                    onlyLinkText = False
                    ' Whitespace inside the captured link is dropped, so a URL broken by a space
                    ' in the source is joined before it is stored.
                    For Each c As Char In tmp
                        If Not Char.IsWhiteSpace(c) Then
                            g = g & c
                        Else
                            hasWhiteSpace = True
                        End If
                    Next
                    tmp = g

                    If tmp.Contains("]") Then
                        If Not tmp.Contains("[") Then
                            tmp = Left(tmp, tmp.Length - 1)
                            onlyLinkText = True
                        End If
                    End If
                Catch ex As Exception
                    'do nothing
                End Try


                'HTML
                If Not plaintext Then
                    ' The link text runs from the ">" that closes the anchor's start tag to
                    ' "</a>", with the upper-case end tag tried as a fallback. It is cut to 150
                    ' characters to fit the VarChar(150) linktext column.
                    pos3 = InStr(k, text, "</a>", CompareMethod.Text)
                    If pos3 = 0 Then
                        pos3 = InStr(k, text, "</A>")
                    End If

                    pos1 = InStr(k, text, ">") + 1
                    bemerk = Chr(34)

                    linkText = Mid(text, pos1, pos3 - pos1)
                    If linkText.Length > 150 Then linkText = Left(linkText, 150)
                    ' Anchors that wrap an image have no readable text, so the URL itself is
                    ' stored as the link text.
                    If linkText.IndexOf("<img") >= 0 Then
                        linkText = tmp
                    End If
                Else
                    linkText = tmp
                End If
                ' VB's And binds tighter than Or, so "#" anchors are always skipped. Other links
                ' are rewritten only when they point away from this server and the fixed site
                ' address, except that PDF links are always rewritten.
                If Not Left(tmp, 1) = "#" And (InStr(tmp, server) = 0 And InStr(tmp, "http://www.site.example") = 0 Or InStr(tmp, ".pdf") <> 0) Then 'keine absoluten adressen
                    ' Each rewritten link gets the next number in a running count. The count plus
                    ' 20 is passed on with the link: as objId to InsertUrl, or as the negative oi
                    ' value.
                    tgtSpace += 1
                    tmp = tmp.Replace("'", "")
                    tmp = tmp.Replace(Chr(34), "")

                    'Hack for stop remove the first character
                    If plaintext Then
                        ' In plain text the replacement starts one character earlier so that the "
                        ' [" inserted below replaces the separator in front of the link.
                        j = j - 1

                        If onlyLinkText Then
                            ' A 10-character window around the start of a bracketed link is
                            ' searched for its "[", which is removed so the rewritten link is not
                            ' wrapped twice.
                            Dim tmp5 = Mid(text, j - 6, 10)
                            If tmp5.Contains("[") Then
                                text = Left(text, j - 7) & tmp5.Replace("[", "") & Mid(text, j + 3)
                            End If
                        End If
                    End If

                    If URL_key Then
                        ' The https marker is restored before storing, so the redirect target and
                        ' the saved link text hold the real scheme.
                        Dim shorturl = InsertUrl(tmp.Replace("http://@@", "https://"), linkText.Replace("http://@@", "https://"), tgtSpace + 20, _deliveryID)
                        If plaintext Then
                            ' A plain-text link becomes " [server rd.aspx?su=key&ci=[ContactID]]".
                            ' bemerk is empty here because only the HTML branch sets it, and
                            ' [ContactID] stays a literal token in the output.
                            text = Left(text, j - 1) & " [" & server & "rd.aspx?su=" & shorturl & "&ci=[ContactID]]" & bemerk & Mid(text, k + 1)
                        Else
                            ' Left(text, j) keeps everything up to and including the opening
                            ' quote. bemerk adds the closing quote, and the text resumes after the
                            ' original closing quote at k.
                            text = Left(text, j) & server & "rd.aspx?su=" & shorturl & "&ci=[ContactID]" & bemerk & Mid(text, k + 1)
                        End If
                    Else
                        If Not plaintext Then
                            ' "&" or "&amp;" inside the target become "|", so the whole target
                            ' stays one tg query value of dr.aspx.
                            tmp = Replace(tmp, "&amp;", "|")
                            tmp = Replace(tmp, "&", "|")
                            tmp = Replace(tmp, Chr(34), "")
                            ' "+" binds tighter than "&", so the count plus 20 is added before
                            ' concatenation. The first rewritten link gets oi=-21, and
                            ' [DeliveryID] and [ContactID] stay literal tokens.
                            text = Left(text, j) & server & "dr.aspx?tg=" & tmp & "&nd=[DeliveryID]&ci=[ContactID]&oi=-" & tgtSpace + 20 & bemerk & Mid(text, k + 1)
                        End If
                    End If
                End If
                ' The search continues just after the end of the old link. Positions after the
                ' replacement shift, but k still points inside the text that follows.
                j = k + 1
            Else
                i = True
            End If
        End While
        ' Remaining https markers are restored, and the double space produced by a plain-text " ["
        ' insertion after existing spaces is collapsed.
        ToShortURL = text.Replace("http://@@", "https://")
        ToShortURL = ToShortURL.Replace("  [", " [")
    End Function

    Public Shared Function InsertUrl(urlAddress As String, linkText As String, objId As Integer, _deliveryID As Integer) As String
        Dim sNewKey As String = ""
        ' There are 36 allowed characters. A key is compared with existing ones in lower case, so
        ' only lower-case letters are drawn.
        Dim sAllowChar As String = "abcdefghijklnmopqrstuvwxyz0123456789"
        Using oRandom As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
            ' The length is 6 plus a random 0 or 1. The loops run from 0 to that value inclusive,
            ' so keys are 7 or 8 characters long, which fits the VarChar(10) column.
            Dim iLengthKey As Integer = 6 + NextRandomIndex(oRandom, 2)
            For index = 0 To iLengthKey
                sNewKey += sAllowChar.Substring(NextRandomIndex(oRandom, sAllowChar.Length), 1)
            Next index
            ' New keys are drawn until CheckURLKey reports that none is already stored, ignoring
            ' case.
            While Not CheckURLKey(sNewKey)
                sNewKey = ""
                For index As Integer = 0 To iLengthKey
                    sNewKey += sAllowChar.Substring(NextRandomIndex(oRandom, sAllowChar.Length), 1)
                Next index
            End While
        End Using
        ' The stored redirect target has "&amp;" turned back into "&", so rd.aspx redirects to a
        ' real query string. The target is limited to VarChar(1024) and the link text to
        ' VarChar(150).
        urlAddress = Replace(urlAddress, "&amp;", "&")
        Dim params(4) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@urlkey", SqlDbType.VarChar, 10)
        params(0).Value = sNewKey
        params(1) = New SqlClient.SqlParameter("@url", SqlDbType.VarChar, 1024)
        params(1).Value = urlAddress
        params(2) = New SqlClient.SqlParameter("@deliveryId", SqlDbType.Int)
        params(2).Value = _deliveryID
        params(3) = New SqlClient.SqlParameter("@objid", SqlDbType.Int)
        params(3).Value = objId
        params(4) = New SqlClient.SqlParameter("@linktext", SqlDbType.VarChar, 150)
        params(4).Value = linkText
        Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, "INSERT INTO NL_SHORTURL (shorturl_id, fk_newsletterdelivery_id, fk_obj_id, redirect,linktext) VALUES (@urlkey,@deliveryId,@objid ,@url,@linktext) ", params)
        Return sNewKey
    End Function

    ''' <summary>
    ''' This is rejection sampling. limit is the largest multiple of range that fits in a UInt32,
    ''' and values at or above it are drawn again so that the Mod result is unbiased. maxValue must
    ''' be positive.
    ''' </summary>
    Private Shared Function NextRandomIndex(rng As System.Security.Cryptography.RandomNumberGenerator, maxValue As Integer) As Integer
        Dim buffer(3) As Byte
        Dim range As UInteger = CUInt(maxValue)
        ' For a range of 36, limit is 119304647 × 36 = 4294967292, so only the four largest values
        ' are ever redrawn.
        Dim limit As UInteger = (UInteger.MaxValue \ range) * range
        Dim value As UInteger
        Do
            rng.GetBytes(buffer)
            value = BitConverter.ToUInt32(buffer, 0)
        Loop While value >= limit
        Return CInt(value Mod range)
    End Function

    ''' <summary>
    ''' Returns True when the key is unused, comparing case-insensitively. The reader is closed
    ''' before returning.
    ''' </summary>
    Public Shared Function CheckURLKey(key As String) As Boolean
        Dim check As Boolean = True
        Dim dr As SqlClient.SqlDataReader
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@urlkey", SqlDbType.VarChar, 10)
        params(0).Value = key
        dr = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, "Select Top 1 shorturl_id FROM NL_SHORTURL WHERE (LOWER(shorturl_id) = LOWER(@urlkey))", params)
        If dr.Read Then check = False
        dr.Close()
        Return check
    End Function

    Public Shared Function ConvertSpecialCharacterToHtmlEntites(orgString As String, Optional replaceSpace As Boolean = False) As String
        ' The lookahead keeps existing entities such as "&amp;" or "&#39;". Example: "a & b &amp;
        ' <c>" → "a &amp; b &amp; &lt;c&gt;". Single quotes are not encoded.
        Dim pattern As String = "&(?![a-zA-Z0-9#]+;)"
        Dim objRegex As New System.Text.RegularExpressions.Regex(pattern)

        orgString = objRegex.Replace(orgString, "&amp;")
        orgString = orgString.Replace(">", "&gt;")
        orgString = orgString.Replace("<", "&lt;")
        orgString = orgString.Replace(Chr(34).ToString(), "&quot;")
        If replaceSpace Then
            orgString = orgString.Replace(" ", "&nbsp;")
        End If
        Return orgString
    End Function

    Public Shared Function RevertToSpecialCharacter(sHtmlEntites As String) As String
        ' "&amp;" is decoded first, so "&amp;lt;" ends up as "<". "&nbsp;" always becomes a space,
        ' whether or not replaceSpace was used.
        sHtmlEntites = sHtmlEntites.Replace("&amp;", "&")
        sHtmlEntites = sHtmlEntites.Replace("&gt;", ">")
        sHtmlEntites = sHtmlEntites.Replace("&lt;", "<")
        sHtmlEntites = sHtmlEntites.Replace("&quot;", Chr(34).ToString())
        sHtmlEntites = sHtmlEntites.Replace("&nbsp;", " ")

        Return sHtmlEntites
    End Function
#End Region

#Region "Archive"
    Public Shared Function PrepareArchiveFileFolder() As String
        Dim archiveDeletedFiles As String = String.Empty
        ' The ArchiveDeletedFiles setting is a folder prefix to which the day's yyyyMMdd folder is
        ' appended by plain concatenation, so the setting must end with a separator.
        Dim archiveDeletedFilesSettingValue = Utility.GetSettingValue("ArchiveDeletedFiles")
        If archiveDeletedFilesSettingValue <> "" Then
            archiveDeletedFilesSettingValue = String.Format("{0}{1:yyyyMMdd}/", archiveDeletedFilesSettingValue, DateTime.Now)
            Try
                ' The day folder is created on demand and its full path returned. A missing
                ' setting or any failure returns "", which tells ArchiveFile to do nothing.
                Dim dirInfo As New IO.DirectoryInfo(archiveDeletedFilesSettingValue)
                If Not dirInfo.Exists() Then
                    dirInfo.Create()
                End If
                archiveDeletedFiles = dirInfo.FullName

            Catch ex As Exception
            End Try
        End If
        Return archiveDeletedFiles
    End Function

    Public Shared Function ArchiveFile(fullPath As String, fileName As String) As Boolean
        Dim result As Boolean = False
        Dim archiveDeletedFiles As String = UtilCommon.PrepareArchiveFileFolder()
        If archiveDeletedFiles <> "" Then
            ' The file name is appended directly to the folder path from PrepareArchiveFileFolder,
            ' which ends in a separator when created from a setting written that way.
            Dim destFileName As String = archiveDeletedFiles + fileName
            Dim destFileNameZip As String = destFileName + ".zip"
            ' If the day's archive folder already has a file of that name, that copy is zipped in
            ' place of fullPath.
            If IO.File.Exists(destFileName) Then
                fullPath = destFileName
            End If

            Try
                ' The file is stored at the zip's root, and Save writes the archive under
                ' destFileNameZip, the archive folder name plus ".zip". Any failure returns False.
                Using zipFile As ZipFile = New ZipFile(fileName + ".zip")
                    zipFile.AddFile(fullPath, "")
                    zipFile.Save(destFileNameZip)
                    result = True
                End Using
            Catch ex As Exception
            End Try
        End If

        Return result
    End Function

    ''' <summary>
    ''' Archives the file.
    ''' </summary>
    ''' <param name="sourceFilePath">The full path of the source file.</param>
    ''' <param name="archiveFileName">Name of the archive file.</param>
    ''' <param name="archiveFolderPath">The archive folder.</param>
    ''' <param name="compressArchiveFile">if set to <c>true</c> [compression].</param>
    ''' <param name="deleteSourceFile">if set to <c>true</c> [delete source file, related to move file function].</param>
    Public Shared Function ArchiveFile(sourceFilePath As String, archiveFileName As String, archiveFolderPath As String, compressArchiveFile As Boolean, deleteSourceFile As Boolean) As Boolean
        Dim result As Boolean = False
        If archiveFolderPath <> "" Then
            ' The timestamp goes before the extension, so "report.pdf" becomes
            ' "report_yyyyMMdd_HHmmss.pdf" in the folder named by archiveFolderPath combined with
            ' any subfolders in archiveFileName.
            Dim destFilePath As String = IO.Path.Combine(archiveFolderPath, archiveFileName)
            Dim destFileInfo = New IO.FileInfo(destFilePath)
            Dim tmpFileName = destFileInfo.Name
            tmpFileName = tmpFileName.Substring(0, tmpFileName.Length - destFileInfo.Extension.Length)

            archiveFileName = String.Format("{0}_{1}{2}", tmpFileName, DateTime.Now.ToString("yyyyMMdd_HHmmss"), destFileInfo.Extension)
            destFilePath = IO.Path.Combine(destFileInfo.DirectoryName, archiveFileName)

            Try
                ' deleteSourceFile moves the file and otherwise copies it. Copy does not
                ' overwrite, so a name clash within the same second fails and returns False.
                If deleteSourceFile Then
                    IO.File.Move(sourceFilePath, destFilePath)
                Else
                    IO.File.Copy(sourceFilePath, destFilePath)
                End If

                ' When compressing, the timestamped file is zipped next to itself and the
                ' uncompressed copy is deleted, leaving only the ".zip".
                If compressArchiveFile Then
                    If IO.File.Exists(destFilePath) Then
                        Dim destFileNameZip As String = destFilePath + ".zip"
                        Using zipFile As ZipFile = New ZipFile(destFileNameZip)
                            zipFile.AddFile(destFilePath, "")
                            zipFile.Save(destFileNameZip)
                        End Using

                        IO.File.Delete(destFilePath)
                    End If
                End If

                result = True
            Catch ex As Exception

            End Try
        End If

        Return result
    End Function

    ''' <summary>
    ''' Archives the file include path.
    ''' </summary>
    ''' <param name="additionalPath">The additional path.</param>
    ''' <param name="fullFilePath">The full path of the source file.</param>
    Public Shared Function ArchiveFileIncludePath(additionalPath As String, fullFilePath As String) As Boolean
        ' This form never compresses, so the file is copied as is.
        Return ArchiveFileIncludePath(additionalPath, fullFilePath, False)
    End Function
    Public Shared Function ArchiveFileIncludePath(additionalPath As String, fullFilePath As String, compress As Boolean) As Boolean
        Dim result As Boolean = False
        Dim archiveDeletedFiles As String = Utility.GetSettingValue("ArchiveDeletedFiles")
        If archiveDeletedFiles <> "" Then
            ' The folder is the ArchiveDeletedFiles setting, then a yyyyMMdd-HHmm folder, then
            ' additionalPath. Files archived within the same minute therefore share a folder.
            archiveDeletedFiles = IO.Path.Combine(archiveDeletedFiles, String.Format("{0:yyyyMMdd-HHmm}", DateTime.Now))
            ' Slashes become backslashes and outer backslashes are trimmed, so the path stays
            ' relative and Path.Combine does not throw away the archive root.
            archiveDeletedFiles = IO.Path.Combine(archiveDeletedFiles, additionalPath.Replace("/", "\").Trim("\".ToCharArray()))

            Try
                Dim dirInfo As New IO.DirectoryInfo(archiveDeletedFiles)
                If Not dirInfo.Exists() Then
                    dirInfo.Create()
                End If
                archiveDeletedFiles = dirInfo.FullName
            Catch ex As Exception
            End Try
        End If

        If archiveDeletedFiles <> "" Then
            Dim arcFileInfo = New IO.FileInfo(fullFilePath)
            If IO.File.Exists(arcFileInfo.FullName) Then
                ' A trailing backslash is ensured before names are appended by concatenation.
                If Not archiveDeletedFiles.EndsWith("\") Then archiveDeletedFiles += "\"
                ' Compressing writes "<name>.zip" with the file at the zip's root. Otherwise the
                ' file is copied and an earlier copy in the same minute folder is overwritten.
                If compress Then
                    Dim destFileNameZip As String = ""
                    destFileNameZip = archiveDeletedFiles + arcFileInfo.Name + ".zip"

                    Try
                        Using zipFile As ZipFile = New ZipFile(destFileNameZip)
                            zipFile.AddFile(arcFileInfo.FullName, "")
                            zipFile.Save(destFileNameZip)
                            result = True
                        End Using
                    Catch ex As Exception
                    End Try
                Else
                    Dim destFile As String = IO.Path.Combine(archiveDeletedFiles, arcFileInfo.Name)
                    Try
                        IO.File.Copy(arcFileInfo.FullName, destFile, True)
                        result = True
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If

        Return result
    End Function

    Public Shared Function PrepareArchiveImageFolder() As String
        Dim archiveDeletedImages As String = String.Empty
        Dim archiveDeletedImagesSettingValue = Utility.GetSettingValue("ArchiveDeletedImages")
        If archiveDeletedImagesSettingValue <> "" Then
            ' Same layout as PrepareArchiveFileFolder, but rooted at the ArchiveDeletedImages
            ' setting.
            archiveDeletedImagesSettingValue = String.Format("{0}{1:yyyyMMdd}/", archiveDeletedImagesSettingValue, DateTime.Now)
            Try
                Dim dirInfo As New IO.DirectoryInfo(archiveDeletedImagesSettingValue)
                If Not dirInfo.Exists() Then
                    dirInfo.Create()
                End If
                archiveDeletedImages = dirInfo.FullName

            Catch ex As Exception
            End Try
        End If
        Return archiveDeletedImages
    End Function

    Public Shared Function ArchiveImage(fullPath As String, fileName As String) As Boolean
        Dim result As Boolean = False
        Dim archiveDeletedImages As String = UtilCommon.PrepareArchiveImageFolder()
        If archiveDeletedImages <> "" Then
            Dim destFileName As String = archiveDeletedImages + fileName
            Dim destFileNameZip As String = destFileName + ".zip"
            Try
                ' Unlike ArchiveFile, an image is always taken from fullPath, with no substitution
                ' by an earlier archived copy.
                Using zipFile As ZipFile = New ZipFile(fileName + ".zip")
                    zipFile.AddFile(fullPath, "")
                    zipFile.Save(destFileNameZip)
                    result = True
                End Using
            Catch ex As Exception
            End Try
        End If

        Return result
    End Function
#End Region

#Region "Utility"
    Public Shared Function CompareDataTable(datatable1 As DataTable, datatable2 As DataTable) As Boolean
        ' Row and column counts must match before cells are compared. Two tables with no rows are
        ' equal when their column counts match.
        If (datatable1.Rows.Count <> datatable2.Rows.Count) Or (datatable1.Columns.Count <> datatable2.Columns.Count) Then
            Return False
        End If

        If datatable1.Rows.Count = 0 Then Return True

        For row As Integer = 0 To datatable1.Rows.Count - 1
            For column As Integer = 0 To datatable1.Columns.Count - 1
                ' Cells are compared by position through ToString, so 1 equals "1" and DBNull
                ' equals "". Column names and types are not compared.
                If datatable1.Rows(row)(column).ToString() <> datatable2.Rows(row)(column).ToString() Then
                    Return False
                End If
            Next
        Next

        Return True
    End Function
#End Region

#Region "Cu Structure"

    ''' <summary>
    ''' Check Obj has relation with CU Entry object
    ''' </summary>
    Public Shared Function IsCUEntry(container As Obj) As Boolean
        ' Only containers can be entries. Any other class returns False without asking the
        ' database.
        If (container.ClassId = CUClass.Container) Then
            Return IsCUEntry(container.Id)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Check Obj has relation with CU Entry object
    ''' </summary>
    Public Shared Function IsCUEntry(containerId As Integer) As Boolean
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@container_id", containerId)
            ' The query first finds the container's inheriting parents (relation type 3), then
            ' checks whether any of them has a master relation (type 2) to a class 7 object. Rows
            ' found mean the container belongs to an entry.
            Dim strSQL As String = ";WITH parent AS (  " & vbCrLf &
            "    SELECT parent_obj_id  " & vbCrLf &
            "    FROM   OBJ_RELATIONS  " & vbCrLf &
            "    WHERE  child_obj_id = @container_id  " & vbCrLf &
            "           AND TYPE = 3" & vbTab & vbTab & "-- Inheriting relation  " & vbCrLf &
            ")  " & vbCrLf &
            "SELECT obj.obj_id, obj.objname  " & vbCrLf &
            "FROM   OBJ_RELATIONS r  " & vbCrLf &
            "       INNER JOIN parent  " & vbCrLf &
            "            ON  parent.parent_obj_id = r.child_obj_id  " & vbCrLf &
            "       INNER JOIN obj  " & vbCrLf &
            "            ON  r.parent_obj_id = obj.obj_id  " & vbCrLf &
            "WHERE  obj.obj_class_id = 7  " & vbCrLf &
            "       AND TYPE = 2" & vbTab & "-- Master relation"
            dr = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL, params)
            ' Any error returns False, and the reader is closed in the Finally block.
            Return dr.HasRows
        Catch ex As Exception
            Return False
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Function

    ''' <summary>
    ''' Check page has relation with CU Entry object
    ''' </summary>
    Public Shared Function IsDetailPage(page As Obj) As Boolean
        ' A page counts as a detail page when its first container, indexed from 1, is an entry.
        If (page IsNot Nothing AndAlso page.Containers.Count > 0) Then
            Dim container As Obj = page.Containers(1)
            Return IsCUEntry(container)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Check if a CU Entry is child of CU Master entry
    ''' </summary>
    Public Shared Function IsMasterEntry(objId As Integer) As Boolean
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim params(1) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@child_obj_id", objId)
            'relationParentType: 2 is master relation, 7 is CU Master entry
            params(1) = New SqlClient.SqlParameter("@relationType", 2)
            ' Unlike IsCUEntry, this checks the object's own direct master relation to a class 7
            ' parent, without going through inheriting parents.
            Dim strSQL As String = "SELECT r.obj_relations_id FROM   OBJ_RELATIONS r        INNER JOIN OBJ             ON  dbo.OBJ.obj_id = r.parent_obj_id WHERE  child_obj_id = @child_obj_id        AND [type] = @relationType        AND OBJ.obj_class_id = 7 "
            dr = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL, params)
            Return dr.HasRows
        Catch ex As Exception
            Return False
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Function

    ''' <summary>
    ''' Check a CUEntry is child of CU master entry by is MasterPage
    ''' </summary>
    ''' <param name="container">CUEntry object</param>
    Public Shared Function IsMasterEntry(container As Obj) As Boolean
        ' This checks in memory for any parent relation of Master type. Unlike the Integer
        ' overload, it makes no database call and does not check the parent's class.
        If (container.ClassId = CUClass.Container) Then
            For Each ri As Relation In container.ParentRelations
                If (ri.RelationType = RelationType.Master) Then Return True
            Next
        End If

        Return False
    End Function

    Public Shared Function GetRootPathForStaticFile(CUPage As Page) As String
        Dim defaultRootPath As String = ".."

        Try
            ' Preview pages always use "..". Live pages get one more "/.." for each path segment
            ' after the first, so LivePath "/web/de/news/" with three segments gives "../../..".
            If Not CUPage.Preview Then
                Dim livePath As String = CUPage.Web.LivePath
                Dim pathParts As String() = livePath.Split("/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                If pathParts.Length > 0 Then
                    For count As Integer = 1 To pathParts.Length - 1
                        defaultRootPath += "/.." 'this code is to build relative path
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        Return defaultRootPath
    End Function

#End Region

#Region "Select value to dropdown"
    Public Shared Sub SetValueToDropDown(ddl As System.Web.UI.WebControls.DropDownList, value As String)
        ' The first item whose Value matches exactly is selected. With no match the current
        ' selection is left as it was.
        For Each item As ListItem In ddl.Items
            If item.Value = value Then
                ddl.SelectedValue = item.Value
                Exit For
            End If
        Next
    End Sub

    Public Shared Sub SetTextToDropDown(ddl As System.Web.UI.WebControls.DropDownList, text As String)
        For Each item As ListItem In ddl.Items
            ' The item is found by text but selected through its value. If two items share that
            ' value, SelectedValue picks the first item with it.
            If item.Text = text Then
                ddl.SelectedValue = item.Value
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "Select value to CheckBoxList"
    Public Shared Sub SetValueToCheckboxList(chkl As System.Web.UI.WebControls.CheckBoxList, value As String)
        ' Matching items are marked selected without clearing others, so several calls build up a
        ' multiple selection.
        For Each item As ListItem In chkl.Items
            If item.Value = value Then
                item.Selected = True
                Exit For
            End If
        Next
    End Sub

    Public Shared Sub SetTextToCheckboxList(chkl As System.Web.UI.WebControls.CheckBoxList, text As String)
        For Each item As ListItem In chkl.Items
            ' Text-based counterpart of SetValueToCheckboxList: only the first item with that text
            ' is marked, and other selections stay.
            If item.Text = text Then
                item.Selected = True
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "Common Classes"
    ''' <summary>
    ''' Công cụ xác định Mime Type
    ''' </summary>
    ''' <param name="Extension">File Extension</param>
    ''' <returns>Mime Type</returns>
    Public Shared Function MimeType(ByVal Extension As String) As String
        Dim mime As String = "application/octet-stream"
        ' Empty input returns the generic binary type at once.
        If String.IsNullOrEmpty(Extension) Then
            Return mime
        End If

        Dim ext As String = Extension.ToLower()
        ' The type comes from the server's Windows registry key for the extension under
        ' HKEY_CLASSES_ROOT. The extension must include its dot, as in ".pdf", and unregistered
        ' types stay application/octet-stream.
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ext)

        If (regKey IsNot Nothing) AndAlso (regKey.GetValue("Content Type") IsNot Nothing) Then
            mime = regKey.GetValue("Content Type").ToString()
        End If

        Return mime
    End Function

    Public Shared Function CheckActiveLanguage(cont As Container) As Boolean
        'check part language option
        'if part language is not assigned -> use obj language
        'if existed obj language -> check the active status
        'else check part language
        If cont.Languages.ActiveLanguage IsNot Nothing AndAlso cont.Languages.ActiveLanguage.Publish Then
            Return True
        End If

        ' When part properties are enabled and the container's EnablePartProperty is not "0", the
        ' container's own language decides alone: no active language means inactive.
        If IsSettingTrue("EnablePartProperty") Then
            If cont.Properties("EnablePartProperty").Value <> "0" Then
                If cont.Languages.ActiveLanguage Is Nothing Then
                    Return False
                End If
                Return cont.Languages.ActiveLanguage.Publish
            End If
        End If

        ' Otherwise the parent's active language decides. A container whose own language is
        ' unpublished can still be active through its parent.
        If cont.Parent IsNot Nothing Then
            Return cont.Parent.Languages.ActiveLanguage.Publish
        End If

        Return False
    End Function

    ''' <summary>
    ''' Kiem tra setting c4y co gia tri la true
    ''' </summary>
    Public Shared Function IsSettingTrue(ByVal settingKey As String) As Boolean
        Dim result As Boolean = False
        ' The value is trimmed and lower-cased, so " TRUE " and "1" both count as true. Anything
        ' else, including an empty setting, is False.
        Dim settingValue As String = Utility.GetSettingValue(settingKey).ToLower().Trim()
        'Gia gia tri true cu3.xml
        If (settingValue = "true") Or (settingValue = "1") Then
            result = True
        End If

        Return result
    End Function

    Public Shared Function IsTrue(ByVal value As String) As Boolean
        Dim result As Boolean = False
        'Gia gia tri true cu3.xml
        If (value.Equals("true", StringComparison.InvariantCultureIgnoreCase)) Or (value.Equals("1")) Then
            result = True
        End If
        Return result
    End Function


    ''' <summary>
    ''' check if relation is published/
    ''' default input is Web
    ''' </summary>
    Public Shared Function isPublished(ByVal child_obj_id As Integer, ByVal parent_obj_id As Integer) As Boolean
        Dim result As Boolean = False
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim params(2) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@child_obj_id", child_obj_id)
            params(1) = New SqlClient.SqlParameter("@parent_obj_id", parent_obj_id)
            ' The row must link exactly this child to this parent with status 3, Publish per the
            ' inline note. A publish status held elsewhere is not seen.
            params(2) = New SqlClient.SqlParameter("@status", 3) 'enum Publish

            dr = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text,
                                                                   "SELECT Top 1 child_obj_id FROM OBJ_RELATIONS WHERE child_obj_id=@child_obj_id AND parent_obj_id = @parent_obj_id AND status=@status", params)
            Return dr.HasRows
        Catch ex As Exception
            Return False
        Finally
            If (dr IsNot Nothing) Then dr.Close()
        End Try
    End Function

#End Region

#Region ""

    Public Shared Function childWithLookup3(partID As Integer) As List(Of Integer)
        Dim objIds As New List(Of Integer)
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@part_id", partID)
        ' The query returns OBJ_PROP_VALUE row ids, not object ids. They belong to the class 9
        ' descendants of the part, for property fields 4 and 25 whose ValueLookUp is 3.
        ' setFileInfo writes path into field 4 and template path into field 25 of these rows.
        Dim strSQL As String = "SELECT OBJ_PROP_VALUE_id FROM OBJ_PROP_VALUE " & vbCrLf &
            "WHERE obj_id IN ( " & vbCrLf &
            vbTab & "select obj_id from GetChildObjects(0,@part_id) " & vbCrLf &
            vbTab & "WHERE obj_class_id = 9 " & vbCrLf &
            ") " & vbCrLf &
            "AND obj_prop_field_id IN (4, 25) " & vbCrLf &
            "AND ValueLookUp = 3"
        Try
            ' Any failure is swallowed, and the ids read up to that point are returned.
            Using dr As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL, params)
                While dr.Read()
                    objIds.Add(CInt(dr(0)))
                End While
                dr.Close()
            End Using
        Catch ex As Exception

        End Try

        Return objIds
    End Function

    Public Shared Sub getFirstFilePathInfo(parentObjID As Integer, ByRef Path As String, ByRef TemplatePath As String)
        Try
            ' The part's ancestor pages (class 3) are collected, and then their order is reversed
            ' before each one is tried.
            Dim strSql As String = "SELECT obj_id FROM dbo.GetParentObjects(0, @parent_id) WHERE obj_class_id = 3"
            Dim listPageId As New List(Of Integer)
            Dim parameters(0) As SqlClient.SqlParameter
            parameters(0) = New SqlClient.SqlParameter("@parent_id", parentObjID)

            Dim drPages As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSql, parameters)
            While drPages.Read
                listPageId.Add(CInt(drPages(0)))
            End While
            drPages.Close()

            listPageId.Reverse()

            Dim sqlGetPathInfo As String = "udsp_Get_FirstFile_PathInfo"
            Dim paramGetPathInfo(1) As SqlClient.SqlParameter
            Dim dr As SqlClient.SqlDataReader

            For Each pageId As Integer In listPageId
                paramGetPathInfo(0) = New SqlClient.SqlParameter("@new_part_id", parentObjID)
                paramGetPathInfo(1) = New SqlClient.SqlParameter("@page_id", pageId)
                dr = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, sqlGetPathInfo, paramGetPathInfo)
                ' Each page that yields a row overwrites both outputs. A page without a row keeps
                ' the previous values, so callers should pass empty strings in.
                If dr.Read Then
                    Path = CStr(IIf(dr("Path") Is DBNull.Value, "", dr("Path")))
                    TemplatePath = CStr(IIf(dr("TemplatePath") Is DBNull.Value, "", dr("TemplatePath")))
                End If
                dr.Close()

                ' The search stops at the first page that supplies both a path and a template
                ' path.
                If Not (String.IsNullOrEmpty(Path) Or String.IsNullOrEmpty(TemplatePath)) Then Exit For
            Next

        Catch ex As Exception
            ' Any error clears both outputs, which makes setFileInfo fall back to the default
            ' settings.
            Path = ""
            TemplatePath = ""
        End Try
    End Sub

    Public Shared Sub setFileInfo(partID As Integer)
        Dim PathPartFirstfile As String = ""
        Dim TemplatePartFirstfile As String = ""
        getFirstFilePathInfo(partID, PathPartFirstfile, TemplatePartFirstfile)

        Dim listPropertiesWillUpdate As List(Of Integer) = childWithLookup3(partID)

        Dim childParams(2) As SqlClient.SqlParameter
        childParams(0) = New SqlClient.SqlParameter("@path", PathPartFirstfile)
        childParams(1) = New SqlClient.SqlParameter("@templatePath", TemplatePartFirstfile)

        ' With inherited path info, each listed property row is overwritten. Each UPDATE is
        ' limited to its own field id, so a given row is changed by only one of the two
        ' statements.
        If Not (String.IsNullOrEmpty(PathPartFirstfile) Or String.IsNullOrEmpty(TemplatePartFirstfile)) Then
            Dim strSqlChild As String = "UPDATE OBJ_PROP_VALUE " & vbCrLf &
           "SET    [Value] = @path " & vbCrLf &
           "WHERE  OBJ_PROP_VALUE_id = @propValID " & vbCrLf &
           "       AND obj_prop_field_id = 4 " & vbCrLf &
           "       AND ValueLookup = 3; " & vbCrLf &
           " " & vbCrLf &
           "UPDATE OBJ_PROP_VALUE " & vbCrLf &
           "SET    [Value] = @templatePath " & vbCrLf &
           "WHERE  OBJ_PROP_VALUE_id = @propValID " & vbCrLf &
           "       AND obj_prop_field_id = 25 " & vbCrLf &
           "       AND ValueLookup = 3;"

            For Each propValID As Integer In listPropertiesWillUpdate
                childParams(2) = New SqlClient.SqlParameter("@propValID", propValID)
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, strSqlChild, childParams)
            Next
        Else
            ' Without inherited info, the DefaultFile_Path and DefaultFile_TemplatePath settings
            ' are used, and only rows whose value is still empty are filled, so values already
            ' entered are kept.
            PathPartFirstfile = Utility.GetSettingValue("DefaultFile_Path")
            TemplatePartFirstfile = Utility.GetSettingValue("DefaultFile_TemplatePath")
            childParams(0) = New SqlClient.SqlParameter("@path", PathPartFirstfile)
            childParams(1) = New SqlClient.SqlParameter("@templatePath", TemplatePartFirstfile)

            ' If the defaults are also missing, nothing is written. Errors from these updates are
            ' not caught here and reach the caller.
            If Not (String.IsNullOrEmpty(PathPartFirstfile) Or String.IsNullOrEmpty(TemplatePartFirstfile)) Then
                Dim strSqlChild As String = "UPDATE OBJ_PROP_VALUE " & vbCrLf &
               "SET    [Value] = @path " & vbCrLf &
               "WHERE  OBJ_PROP_VALUE_id = @propValID " & vbCrLf &
               "       AND obj_prop_field_id = 4 " & vbCrLf &
               "       AND [value] = ''" & vbCrLf &
               "       AND ValueLookup = 3; " & vbCrLf &
               " " & vbCrLf &
               "UPDATE OBJ_PROP_VALUE " & vbCrLf &
               "SET    [Value] = @templatePath " & vbCrLf &
               "WHERE  OBJ_PROP_VALUE_id = @propValID " & vbCrLf &
               "       AND obj_prop_field_id = 25 " & vbCrLf &
               "       AND [value] = ''" & vbCrLf &
               "       AND ValueLookup = 3;"

                For Each propValID As Integer In listPropertiesWillUpdate
                    childParams(2) = New SqlClient.SqlParameter("@propValID", propValID)
                    Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, strSqlChild, childParams)
                Next
            End If

        End If

    End Sub

#End Region

#Region "Email"
    ''' <summary>
    ''' Split the text to multiline, each line has 72 characters
    ''' </summary>
    Public Shared Function LimitCharacterForPlainTextEmail(ByVal content As String) As String
        Try
            Dim result As New Text.StringBuilder()

            ' Splitting on CR and LF separately leaves an empty entry between the two characters
            ' of each CRLF, and the toggle below removes these.
            Dim lines As String() = content.Split(vbCrLf.ToCharArray(), StringSplitOptions.None)
            Dim countEmptyLine As Boolean = False

            For Each line As String In lines
                ' Lines longer than 72 characters are wrapped with padded, CRLF-joined lines by
                ' SplitStringToMultiLine.
                If line.Length > 72 Then
                    result.Append(SplitStringToMultiLine(line, 72))
                    countEmptyLine = False
                Else
                    ' The first empty entry in a row emits CRLF and the next is skipped.
                    ' "ab\r\ncd" gives one break, and "ab\r\n\r\ncd" gives two, so blank lines
                    ' survive while the split's extra entries do not.
                    If line.Length = 0 Then
                        If countEmptyLine = False Then
                            countEmptyLine = True
                            result.Append(vbCrLf)
                        Else
                            countEmptyLine = False
                        End If
                    Else
                        countEmptyLine = False
                        result.Append(line)
                    End If
                End If
            Next

            Return result.ToString()
        Catch
            ' On any error the content is returned unchanged.
            Return content
        End Try
    End Function

    Public Shared Function SplitStringToMultiLine(ByVal input As String, ByVal maxCharaterPerLine As Integer) As String
        ' Input within the limit comes back unpadded, so the last piece of a wrapped line is not
        ' padded.
        If input.Length <= maxCharaterPerLine Then
            Return input
        End If

        Dim result As New Text.StringBuilder()

        Dim searchIndex As Integer = maxCharaterPerLine 'index cuối cùng bắt đầu search space

        ' If the character at the limit is a space, the line breaks there. Otherwise the scan goes
        ' back to the last space, down to index 1.
        If input.Substring(searchIndex, 1) <> " " Then
            Dim hasSpace As Boolean = False
            For index As Integer = searchIndex To 1 Step -1
                If input.Substring(index, 1) = " " Then
                    hasSpace = True
                    searchIndex = index 'Neu tim duoc space, ket thuc line ngay space
                    Exit For
                End If
            Next

            ' A first word longer than the limit is kept whole: the break moves to the first space
            ' after it, or to the end when there is none.
            If Not hasSpace Then
                'Neu chuoi ko co space
                'Tim space ben phai (neu co)
                searchIndex = 0
                For index As Integer = 1 To input.Length - 1
                    If input.Substring(index, 1) = " " Then
                        searchIndex = index
                        Exit For
                    End If
                Next
                If searchIndex = 0 Then
                    searchIndex = input.Length
                End If
            End If

        End If

        If searchIndex > 0 Then
            Dim currentLine As String = input.Substring(0, searchIndex)
            If input.Length > currentLine.Length Then
                ' The single space at the break is dropped, and the rest is wrapped recursively.
                ' "hello world again" with limit 10 gives "hello     ", "world     " and "again".
                input = input.Substring(currentLine.Length + 1) 'Bỏ luôn space 
            Else
                input = String.Empty
            End If

            currentLine = currentLine.PadRight(maxCharaterPerLine, " "c)
            If input.Length > 0 Then
                result.Append(currentLine + vbCrLf)
                result.Append(SplitStringToMultiLine(input, maxCharaterPerLine))
            Else
                result.Append(currentLine)
            End If
        End If

        Return result.ToString()
    End Function

#End Region

#Region "Conn string"
    Public Shared Function AddApplicationNameToConnString(connectionString As String, applicationName As String) As String
        ' The name is appended only when no "Application Name" key is present, ignoring case. For
        ' example, "Server=x;Database=y" with "Job" gives "Server=x;Database=y; Application
        ' Name=Job;".
        If connectionString.IndexOf("Application Name", StringComparison.OrdinalIgnoreCase) < 0 Then
            Return String.Format("{0}; Application Name={1};", connectionString, applicationName)
        End If
        Return connectionString
    End Function
#End Region

    Public Shared Function DisplayFriendlyErrorMessage(currentUsername As String, ByRef friendlyMessage As String) As Boolean
        ''check if user is OM or OA
        ''should we define only one friendly error message or each message is for every error cases
        friendlyMessage = "FriendlyErrorMessage"
        If String.IsNullOrEmpty(currentUsername) Then
            Return False
        End If

        Try
            Dim isOAOM As Boolean
            Dim isInternal As Boolean
            Dim cmdGetRoleID As SqlClient.SqlDataReader
            Dim paramGetRoleID As New SqlClient.SqlParameter("@username", currentUsername)
            Dim strSQL As String = "SELECT role_Id, internal FROM CU_CONTACT WHERE username = @username "

            cmdGetRoleID = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL, New SqlClient.SqlParameter() {paramGetRoleID})
            ' A username with no row leaves both flags False, so it is treated like an ordinary
            ' user and gets the friendly message.
            If cmdGetRoleID.Read Then
                isOAOM = CInt(cmdGetRoleID(0)).Equals(10)
                isInternal = CBool(cmdGetRoleID(1))
            End If
            cmdGetRoleID.Close()

            ' Users with role id 10 or the internal flag get False, and everyone else gets the
            ' labelled text in the current UI language and True. Lookup errors end in False.
            If Not (isOAOM Or isInternal) Then
                Dim lb As New Renmenex.Labelling.Labelling(Identity.UILanguageId)
                friendlyMessage = lb.getString("FriendlyErrorMessage")
                Return True
            End If
        Catch
        End Try

        Return False
    End Function

#Region "Active Content Property"

    Public Shared Function IsActiveContentProperty(obj As Obj) As Boolean
        Dim intOut As Integer = 0

        ' The property must parse as a positive integer, so an empty or zero value means no
        ' content property.
        Return Integer.TryParse(obj.Properties("ContentPropertyID").Value, intOut) AndAlso intOut > 0
    End Function

    Public Shared Function IsActiveContentPropertyDefinition(obj As Obj) As Boolean
        Dim intOut As Integer = 0

        Return Integer.TryParse(obj.Properties("ContentPropertySelectionDefID").Value, intOut) AndAlso intOut > 0
    End Function

    Public Shared Function GetContentPropertySourcePage(obj As Obj) As String
        Dim objParentId As Integer = 0

        ' The parent id is passed only when ContentPropertyFromParent is "1", and is 0 otherwise.
        If obj.Properties("ContentPropertyFromParent").Value = "1" Then
            objParentId = obj.ParentId
        End If

        ' The iframe uses a relative "../ContentProperty/" source. The format places property id,
        ' object id, language, parent id and class id into its query string.
        Return String.Format("<iframe class=""content-property"" id=""content-property-{1}"" data-objId=""{1}"" src=""../ContentProperty/?propertyBasicId={0}&objId={1}&objParentId={3}&languageId={2}&classId={4}""></iframe>", _
                             obj.Properties("ContentPropertyId").Value, obj.Id, obj.LanguageCode, objParentId, obj.ClassId)
    End Function

    Public Shared Function RenderContentPropertySourcePage(o As Obj) As String
        If IsActiveContentProperty(o) Then
            ' Inactive objects render nothing, so callers can append the result unconditionally.
            Return String.Format("<div>{0}</div>", GetContentPropertySourcePage(o))
        End If
        Return ""
    End Function

#End Region

#Region "Listpage of Cu Entry (Obj_id = 3)"

    Public Shared Sub ExecuteWorkflowActionForContentListPage(page As Obj, Optional eventName As String = "Publish")
        'check publish list page -> trigger action page
        If (String.IsNullOrEmpty(eventName)) Then
            eventName = "Publish"
        End If
        Dim intOut As Integer = 0

        ' The action page id comes from ContentPropertyActionPageID, and a workflow is started
        ' only for a positive id whose event has a workflow with Id above 0.
        If Integer.TryParse(page.Properties("ContentPropertyActionPageID").Value, intOut) And intOut > 0 Then
            Dim actionObj As New Obj(intOut)
            If actionObj.Events(eventName).Workflow.Id > 0 Then
                ' The workflow runs on its own thread, named after the object's name and id, and
                ' the caller does not wait for it or see its errors.
                Dim workflowThread As System.Threading.Thread = New System.Threading.Thread(Sub() actionObj.Events(eventName).Workflow.Start())
                workflowThread.Name = actionObj.ObjName & actionObj.Id.ToString()
                workflowThread.Start()
            End If
        End If
    End Sub

#End Region

#Region "Web service call"
    ''' <summary>
    ''' Web service root setting name
    ''' </summary>
    Private Shared Function WebServiceRoot() As String
        Return Utility.GetSettingValue("Intranet_WS_Root")
    End Function

    ''' <summary>
    ''' Call web service and sync publish document
    ''' </summary>
    ''' <param name="objIdDocuments">List object ID of document</param>
    Public Shared Function SyncPublishDocument(objIdDocuments As List(Of Integer)) As SyncPublishDocumentResult
        Dim result As SyncPublishDocumentResult = Nothing
        Try
            Dim wsRoot As String = WebServiceRoot()
            ' The document ids are posted as one comma-separated form field together with client 0
            ' and the current contact id.
            Dim syncUrl As String = String.Format("{0}/File/SyncPublishDocument", wsRoot)
            Dim ids As String = String.Join(",", objIdDocuments.Select(Function(i) i.ToString()).ToArray())
            Dim data As New Specialized.NameValueCollection()
            data.Add("ClientId", "0")
            data.Add("UserId", Identity.ContactId.ToString())
            data.Add("ObjIdDocuments", ids)
            Dim webClient As New System.Net.WebClient()
            Dim resultData As Byte() = webClient.UploadValues(syncUrl, data)
            ' The response bytes are decoded with the system's default encoding before the JSON is
            ' deserialized.
            Dim resultRead = System.Text.Encoding.Default.GetString(resultData)
            result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of SyncPublishDocumentResult)(resultRead)
        Catch ex As Exception
            ' Any failure, network or parsing, returns a result with IsSuccess False and logs the
            ' message.
            result = New SyncPublishDocumentResult()
            result.IsSuccess = False
            DevLog.Write("UtilCommon.vb.[SyncPublishDocument]", ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Publish the page by Web service => ExternalCommand/Notify
    ''' </summary>
    ''' <param name="obj">Page need to publish</param>
    ''' <param name="userId">Current contact id</param>
    Public Shared Function PublishObjData(obj As Obj, userId As Integer, path As String, filename As String) As PublishedResultDto
        Dim result As New PublishedResultDto()
        Dim notifyUrl As String = String.Empty
        Dim params As String = String.Empty
        Try
            'Insert meta data
            Dim metaDataSql As String = "insert into UNDA_Data_Publish_Obj (fk_UNDA_Data_Obj_id, [filepath], [filename], [Status], Active, Hide, Date_Created, UserID_Created)" &
                " VALUES(@objId, @filepath, @filename, 0, 1, 0, GETDATE(), @userId); SELECT @@identity"
            Dim metaDataParams(3) As SqlClient.SqlParameter
            metaDataParams(0) = New SqlClient.SqlParameter("@objId", obj.Id)
            metaDataParams(1) = New SqlClient.SqlParameter("@filepath", If(path, String.Empty))
            metaDataParams(2) = New SqlClient.SqlParameter("@filename", If(filename, String.Empty))
            metaDataParams(3) = New SqlClient.SqlParameter("@userId", userId)
            Dim previewObjDataVersionId = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, metaDataSql, metaDataParams)
            Dim wsRoot As String = Utility.GetSettingValue("Intranet_WS_Root")
            notifyUrl = String.Format("{0}/ExternalCommand/Notify", wsRoot)
            ' Params is a JSON object written by hand: obj is the object id, dataId is the new row
            ' id, and file is "path/filename".
            params = String.Format("{{""obj"":{0},""dataId"":{1},""file"":""{2}/{3}""}}", obj.Id, previewObjDataVersionId, path, filename)
            Dim webClient As New System.Net.WebClient()
            Dim data As New Specialized.NameValueCollection()
            data.Add("CommandName", "publish")
            data.Add("Params", params)
            Dim resultData As Byte() = webClient.UploadValues(notifyUrl, data)
            ' If the reply cannot be read, Result is set False, but the meta-data row from above
            ' is already stored.
            Try
                Dim resultRead = System.Text.Encoding.Default.GetString(resultData)
                result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PublishedResultDto)(resultRead)
            Catch ex As Exception
                result.Result = False
                DevLog.Write("UtilCommon.vb.[PublishObjData]", ex.Message)
            End Try
        Catch ex As Exception
            ' An outer failure is logged with the URL and parameters, and the freshly built result
            ' is returned with values this method does not set.
            DevLog.Write("PublishObjData", "[" & notifyUrl & ",CommandName=publish, Params=" & params & "]" & ex.Message)
        End Try

        Return result
    End Function

    Public Shared Sub PublishListObjData(obj As Obj, userId As Integer, listId As Integer, detailId As Integer)
        Try
            'Insert meta data
            Dim metaDataSql As String = String.Format("insert into UNDA_Data_Publish_Obj (fk_UNDA_Data_Obj_id, [filepath], [filename], [Status], Active, Hide, Date_Created, UserID_Created)" &
                " VALUES({0}, '{2}', '{3}', 0, 1, 0, GETDATE(), {1}); SELECT @@identity", obj.Id, userId, "", "")
            Dim previewObjDataVersionId = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, metaDataSql)
            Dim wsRoot As String = Utility.GetSettingValue("Intranet_WS_Root")
            Dim notifyUrl As String = String.Format("{0}/ExternalCommand/Notify", wsRoot)

            Dim webClient As New System.Net.WebClient()
            Dim data As New Specialized.NameValueCollection()
            data.Add("CommandName", "publish")
            Dim params = String.Format("{{""obj"":{0},""dataId"":{1},""ListId"":{2},""DetailId"":{3}}}", obj.Id, previewObjDataVersionId, listId, detailId)
            data.Add("Params", params)
            ' The JSON parameters are stored in the row's filepath column before the service is
            ' called, so the row records what was sent even if the call fails.
            Dim updatePublishObjDatSql As String = "UPDATE UNDA_Data_Publish_Obj SET filepath=@filepath where UNDA_Data_Publish_Obj_Id=@publishObjId"
            Dim updateParams(1) As SqlClient.SqlParameter
            updateParams(0) = New SqlClient.SqlParameter("@filepath", params)
            updateParams(1) = New SqlClient.SqlParameter("@publishObjId", previewObjDataVersionId)
            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, updatePublishObjDatSql, updateParams)

            ' The service's reply is not read. Success is not reported back to the caller.
            Dim resultData As Byte() = webClient.UploadValues(notifyUrl, data)
        Catch ex As Exception
            DevLog.Write("PublishObjData", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Call web service sync user right
    ''' </summary>
    ''' <param name="pagesToPublish">List page need to publish</param>
    Public Shared Function SyncUserAccess(pagesToPublish As Objects, imagesToPublish As Objects, filesToPublish As Objects) As PublishedResultDto
        Dim result As New PublishedResultDto()
        Dim objIds As String = ""
        Try
            ' Only objects with a positive ContentPropertyId are sent, as "12,15," with a trailing
            ' comma.
            If pagesToPublish.Count > 0 Then
                For Each page As Obj In pagesToPublish
                    If page.ContentPropertyId > 0 Then objIds &= String.Format("{0},", page.Id)
                Next
            End If
            If imagesToPublish.Count > 0 Then
                For Each page As Obj In imagesToPublish
                    If page.ContentPropertyId > 0 Then objIds &= String.Format("{0},", page.Id)
                Next
            End If
            If filesToPublish.Count > 0 Then
                For Each page As Obj In filesToPublish
                    If page.ContentPropertyId > 0 Then objIds &= String.Format("{0},", page.Id)
                Next
            End If

            ' Nothing is posted when no object qualifies, and the default result is returned.
            If objIds.Length > 0 Then
                'call webservice
                Dim wsRoot As String = Utility.GetSettingValue("Intranet_WS_Root")
                Dim notifyUrl As String = String.Format("{0}/ExternalCommand/Notify", wsRoot)
                Dim webClient As New System.Net.WebClient()
                Dim data As New Specialized.NameValueCollection()
                data.Add("CommandName", "UserAccess")

                ' The ids are sent as one JSON string value with client id 0 under the
                ' "UserAccess" command.
                data.Add("Params", String.Format("{{""ClientId"":{0},""objIds"":""{1}""}}", "0", objIds))
                Dim resultData As Byte() = webClient.UploadValues(notifyUrl, data)
                Try
                    Dim resultRead = System.Text.Encoding.Default.GetString(resultData)
                    result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PublishedResultDto)(resultRead)
                Catch ex As Exception
                    result.Result = False
                    DevLog.Write("UtilCommon.vb.[SyncUserAccess.UploadValues]", ex.Message)
                End Try
            End If
        Catch ex As Exception
            result.Result = False
            DevLog.Write("UtilCommon.vb.[SyncUserAccess]", ex.Message)
        End Try

        Return result
    End Function

#End Region

#Region "Update content properties for publishing objects"

    Public Shared Function UpdateFirstPublishDateProperties(pagesToPublish As Objects, imagesToPublish As Objects, filesToPublish As Objects) As Boolean
        Dim objIds As String = ""
        Try
            ' Objects are collected with the same rule as SyncUserAccess: a positive
            ' ContentPropertyId, joined into a trailing-comma id list.
            If pagesToPublish.Count > 0 Then
                For Each objPage As Obj In pagesToPublish
                    If objPage.ContentPropertyId > 0 Then
                        objIds &= String.Format("{0},", objPage.Id)
                    End If
                Next
            End If
            If imagesToPublish.Count > 0 Then
                For Each objPage As Obj In imagesToPublish
                    If objPage.ContentPropertyId > 0 Then
                        objIds &= String.Format("{0},", objPage.Id)
                    End If
                Next
            End If
            If filesToPublish.Count > 0 Then
                For Each objPage As Obj In filesToPublish
                    If objPage.ContentPropertyId > 0 Then
                        objIds &= String.Format("{0},", objPage.Id)
                    End If
                Next
            End If

            If objIds.Length > 0 Then
                Dim params(2) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@ClientId", 0)
                params(1) = New SqlClient.SqlParameter("@ObjIds", objIds)
                params(2) = New SqlClient.SqlParameter("@UserId", Identity.ContactId)
                ' The stored procedure receives the list as text with client 0 and the current
                ' contact. The method returns False only when an exception occurs, and True when
                ' there was nothing to do.
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_Update_FirstPublish_ObjContentProps", params)
            End If
        Catch ex As Exception
            DevLog.Write("UtilCommon.vb.[UpdateFirstPublishDateProperties]", ex.Message)
            Return False
        End Try

        Return True
    End Function

#End Region

#Region "RSS"

    Public Shared Function RelatedContentList(pageId As Integer) As List(Of Integer)
        ' The page id is an Integer, so only digits go into the query text. Hidden links are
        ' excluded and each list appears once.
        Dim objSql As String = String.Format("SELECT DISTINCT fk_UNDA_Data_Obj_id_List FROM UNDA_Data_Publish_ListPage WHERE Hide = 0 AND fk_UNDA_Data_Obj_id_Page = {0}", pageId)
        Dim result As New List(Of Integer)
        Try
            Using dtr As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, objSql)
                While dtr.Read
                    result.Add(CInt(dtr(0).ToString()))
                End While
            End Using
        Catch ex As Exception
            ' A failure is logged, and the ids read before it are returned.
            DevLog.Write("RelatedContentList", ex.Message)
        End Try
        Return result
    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Make zip file
    ''' </summary>
    ''' <param name="filesToZip">List files in website root directory (no files from template directory)</param>
    ''' <param name="path">Path of folder contain zip file</param>
    ''' <param name="fileName">Zip file name</param>
    Public Shared Sub ZipFiles(filesToZip As List(Of WsPublishFileDTO), path As String, fileName As String, WebPath As String)
        ' This form removes the web path from each entry's directory inside the zip.
        ZipFiles(filesToZip, path, fileName, WebPath, False)
    End Sub
    Public Shared Sub ZipFiles(filesToZip As List(Of WsPublishFileDTO), path As String, fileName As String, WebPath As String, keepWebPath As Boolean)
        Dim zip As New Ionic.Zip.ZipFile(fileName)
        Dim destination As String
        For Each file As WsPublishFileDTO In filesToZip
            Try
                ' Source paths are converted to backslashes for the file system.
                Dim source As String = file.Source.Replace("/", "\")
                ' Inside the archive, doubled slashes are collapsed and outer slashes trimmed.
                ' Then every occurrence of WebPath is removed unless the site is at "/" or
                ' keepWebPath is set, so with WebPath "site/" an entry destined for "/site/img/"
                ' lands in "img".
                destination = file.Destination.Replace("//", "/").Trim(CChar("/"))
                If WebPath <> "/" AndAlso Not keepWebPath Then
                    destination = destination.Replace(WebPath, "")
                End If
                ' Missing sources are skipped, and per-file errors are swallowed so one bad entry
                ' does not stop the archive.
                If IO.File.Exists(source) Then
                    zip.AddFile(source, destination)
                End If
            Catch ex As Exception
            End Try
        Next
        ' The zip is written to path plus fileName by concatenation, so path must end with a
        ' separator.
        zip.Save(path + fileName)
    End Sub

    Public Shared Function IsDeleteAbsolutelyFilesWhenDeleteObject() As Boolean
        Return (Utility.GetSettingValueBoolean("DeleteAbsolutelyFilesWhenDeleteObject"))
    End Function

    Public Shared Function GetObjIdsByFilePath(ByVal classId As Integer, ByVal fileName As String, path As String) As List(Of Integer)
        Dim result As List(Of Integer) = New List(Of Integer)()
        ' A blank file name returns an empty list without querying.
        If String.IsNullOrEmpty(fileName) OrElse fileName.Trim() = "" Then Return result
        Try
            ' The path is normalized to forward slashes without outer slashes before it is passed,
            ' so "\img\news\" becomes "img/news".
            Dim tmpPath As String = path.Trim().Replace("\", "/").Trim("/".ToCharArray()).Trim()
            Dim params(2) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@classId", classId)
            params(1) = New SqlClient.SqlParameter("@path", tmpPath)
            params(2) = New SqlClient.SqlParameter("@fileName", fileName)

            Using dataReader As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Get_ObjIds_ByFilePath", params)
                While dataReader.Read()
                    result.Add(dataReader.GetInt32(0))
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetObjIdsByFilePath", ex.Message)
        End Try

        Return result
    End Function

    Public Shared Function GetDeletePhysicalFiles(ByVal objIds As List(Of Integer)) As List(Of ResourceInfoDto)
        Dim result As New List(Of ResourceInfoDto)
        If objIds Is Nothing OrElse objIds.Count() = 0 Then Return result
        Try
            Dim params(0) As SqlClient.SqlParameter
            ' The ids go to the procedure as one comma-separated string. Each returned log row
            ' becomes a ResourceInfoDto.
            params(0) = New SqlClient.SqlParameter("@objIds", String.Join(",", objIds.Select(Function(i) i.ToString()).ToArray()))
            Using dataReader As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_GetLog_PublishedPages_ByObjIds", params)
                While dataReader.Read()
                    Dim dto As ResourceInfoDto = GetResource(dataReader)
                    result.Add(dto)
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetDeletePhysicalFiles", ex.Message)
        End Try

        Return result
    End Function

    Public Shared Function GetPublishedPagesByIds(ByVal publishedPagesIds As List(Of Integer)) As List(Of ResourceInfoDto)
        Dim result As New List(Of ResourceInfoDto)
        If publishedPagesIds Is Nothing OrElse publishedPagesIds.Count() = 0 Then Return result
        Try
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@publishedPagesIds", String.Join(",", publishedPagesIds.Select(Function(i) i.ToString()).ToArray()))
            Using dataReader As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_GetLog_PublishedPages_ByIds", params)
                While dataReader.Read()
                    Dim dto As ResourceInfoDto = GetResource(dataReader)
                    result.Add(dto)
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetPublishedPagesByIds", ex.Message)
        End Try

        Return result
    End Function

    Private Shared Function GetResource(dre As SqlClient.SqlDataReader) As ResourceInfoDto
        Dim dto As ResourceInfoDto = New ResourceInfoDto()

        ' Column types are read strictly: Int32 ids, an Int16 language and a Byte status cast to
        ' LogStatus. A NULL in any string column throws, and callers then keep only the rows read
        ' before it.
        dto.PublishedPageId = dre.GetInt32(dre.GetOrdinal("Id"))
        dto.ObjId = dre.GetInt32(dre.GetOrdinal("ObjId"))
        dto.WebId = dre.GetInt32(dre.GetOrdinal("ObjIdWeb"))
        dto.LanguageId = dre.GetInt16(dre.GetOrdinal("LanguageId"))
        dto.Path = dre.GetString(dre.GetOrdinal("FilePath"))
        dto.FileName = dre.GetString(dre.GetOrdinal("FileName"))
        dto.LanguagePath = dre.GetString(dre.GetOrdinal("LanguagePath"))

        dto.UrlPath = dre.GetString(dre.GetOrdinal("UrlPath"))
        dto.FtpPath = dre.GetString(dre.GetOrdinal("FtpPath"))
        dto.SourcePath = dre.GetString(dre.GetOrdinal("SourcePath"))
        dto.TargetPath = dre.GetString(dre.GetOrdinal("TargetPath"))
        dto.ClassId = dre.GetInt32(dre.GetOrdinal("ClassId"))

        dto.TemplatePath = dre.GetString(dre.GetOrdinal("TemplatePath"))
        dto.Published = dre.GetBoolean(dre.GetOrdinal("Published"))
        dto.ToDelete = dre.GetBoolean(dre.GetOrdinal("ToDelete"))
        dto.Deleted = dre.GetBoolean(dre.GetOrdinal("Deleted"))
        Dim status As Byte = dre.GetByte(dre.GetOrdinal("Status"))
        dto.Status = CType(status, LogStatus)

        Return dto
    End Function

    Public Shared Function GetLogPublishedPagesByFilePath(ByVal path As String, ByVal fileName As String) As List(Of ResourceInfoDto)
        Dim result As New List(Of ResourceInfoDto)
        Try
            Dim params(1) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@FilePath", path)
            params(1) = New SqlClient.SqlParameter("@FileName", fileName)

            Using dataReader As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Get_PublishedPagesByFilePath", params)
                While dataReader.Read()
                    Dim dto As ResourceInfoDto = GetResource(dataReader)
                    result.Add(dto)
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetLogPublishedPagesByFilePath", ex.Message)
        End Try

        Return result
    End Function

    Public Shared Function GetLogPublishedPagesByObjId(ByVal objId As Integer, ByVal published As Boolean?, ByVal toDelete As Boolean?, ByVal deleted As Boolean?) As List(Of ResourceInfoDto)
        Dim result As New List(Of ResourceInfoDto)
        Try
            Dim params(3) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@objId", objId)
            ' A Nothing filter creates a parameter whose Value is null, which SqlClient sends as
            ' "use the procedure's default" rather than as NULL.
            params(1) = New SqlClient.SqlParameter("@Published", published)
            params(2) = New SqlClient.SqlParameter("@ToDelete", toDelete)
            params(3) = New SqlClient.SqlParameter("@Deleted", deleted)

            Using dataReader As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_GetLog_PublishedPages_ByObjId", params)
                While dataReader.Read()
                    Dim dto As ResourceInfoDto = GetResource(dataReader)
                    result.Add(dto)
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetLogPublishedPagesByObjId", ex.Message)
        End Try

        Return result
    End Function

    Public Shared Sub DeleteResourceFiles(dto As DeleteResourceDto, includeDeleteContentTables As Boolean)
        ' The "delete files absolutely" setting is read once and passed down.
        Dim isDeleteAbsolutelyFilesWhenDeleteObject As Boolean = UtilCommon.IsDeleteAbsolutelyFilesWhenDeleteObject()
        Call DeleteResourceFiles(dto, includeDeleteContentTables, isDeleteAbsolutelyFilesWhenDeleteObject)
    End Sub

    Public Shared Sub DeleteResourceFiles(dto As DeleteResourceDto, includeDeleteContentTables As Boolean, isDeleteAbsolutelyFilesWhenDeleteObject As Boolean)
        If dto Is Nothing Then Exit Sub
        Try
            ' When files are not deleted absolutely, the log rows of the objects really deleted
            ' are only reset to not-deleted with Normal status.
            If Not isDeleteAbsolutelyFilesWhenDeleteObject Then
                'Cap nhat lai trang thai unpublished cung da delete thanh cong
                Call UpdatePublishedPages(GetDeletePhysicalFiles(dto.RealDeletedObjIds).Select(Function(r) r.PublishedPageId).ToList(), False, LogStatus.Normal)
            Else
                'Xoa file tren server
                If dto.AllResourcesPublishedToDelete.Any() Then
                    ' Physical removal depends on the web's TransferProtocol: "FTP" and "WS" have
                    ' removers, and any other value deletes nothing.
                    Select Case dto.Web.TransferProtocol
                        Case "FTP"
                            Call DeletePhysicalFilesByFtp(dto, isDeleteAbsolutelyFilesWhenDeleteObject)
                        Case "WS"
                            Call DeletePhysicalFilesByWebService(0, dto.AllResourcesPublishedToDelete, isDeleteAbsolutelyFilesWhenDeleteObject, False)
                        Case Else
                    End Select
                End If
            End If
        Catch ex As Exception
            ' File errors are logged with their stack trace and do not stop the content clean-up
            ' below.
            DevLog.Write("[UtilCommon.vb].DeleteResourceFiles", ex.StackTrace)
        End Try

        'Xoa nội dung tren intranet
        If includeDeleteContentTables Then
            Call DeleteObjContentByObjIds(0, dto.RealDeletedObjIds)
            Call DeleteContentsOnIntranet(0, dto.RealDeletedObjIds)
        End If
    End Sub

    Public Shared Sub DeletePhysicalFilesByFtp(dto As DeleteResourceDto)
        ' The same setting as DeleteResourceFiles decides whether anything is deleted.
        Dim isDeleteAbsolutelyFilesWhenDeleteObject As Boolean = UtilCommon.IsDeleteAbsolutelyFilesWhenDeleteObject()
        Call DeletePhysicalFilesByFtp(dto, isDeleteAbsolutelyFilesWhenDeleteObject)
    End Sub

    ''' <summary>
    ''' Delete resoures of pages by Ftp
    ''' p/s: Don't call this function in sub PublishObjs of Web application
    ''' </summary>
    ''' <param name="dto">Info resources</param>
    ''' <param name="isDeleteAbsolutelyFilesWhenDeleteObject">file deletion status</param>
    Public Shared Sub DeletePhysicalFilesByFtp(dto As DeleteResourceDto, isDeleteAbsolutelyFilesWhenDeleteObject As Boolean)
        ' Without absolute deletion the FTP server is not contacted and no log rows change.
        If Not isDeleteAbsolutelyFilesWhenDeleteObject Then Return
        Dim deletedFiles As List(Of ResourceInfoDto) = New List(Of ResourceInfoDto)()
        Dim deletedFailureFiles As List(Of ResourceInfoDto) = New List(Of ResourceInfoDto)()
        Dim ftpConnection As SecureFTPConnection = Nothing
        ' MakeFtpConnnection fills ftpConnection by reference. Without a connection nothing is
        ' deleted and the log stays unchanged.
        Dim makeConnectStatus As Boolean = dto.MakeFtpConnnection(ftpConnection)
        If Not makeConnectStatus Then
            DevLog.Write("[UtilCommon.vb].DeleteResourceFiles", "Make Ftp connection is failure")
            Exit Sub
        End If

        Dim previousDirectory As String = String.Empty
        Dim sameDirectory As Boolean = False
        For Each fileDto As ResourceInfoDto In dto.AllResourcesPublishedToDelete
            ' Resources can belong to other webs. When the web id changes, dto.Web is switched and
            ' a new connection made, and a failed connection skips that file without listing it as
            ' failed.
            If fileDto.WebId > 0 AndAlso Not dto.Web.Id = fileDto.WebId Then
                dto.Web = New Web(fileDto.WebId)
                makeConnectStatus = dto.MakeFtpConnnection(ftpConnection)
                If Not makeConnectStatus Then
                    DevLog.Write("[UtilCommon.vb].DeleteResourceFiles", "Make Ftp connection is failure")
                    Continue For
                End If
            End If
            ' The connection is opened lazily. After a fresh connect sameDirectory is True, which
            ' forces a ChangeWorkingDirectory because a new session does not start in the previous
            ' target folder.
            If Not ftpConnection.IsConnected Then
                ftpConnection.Connect()
                sameDirectory = True
            End If

            ' The working directory changes only when TargetPath differs from the last one,
            ' ignoring case, so runs of files in one folder need a single change. An empty target
            ' keeps the current directory.
            If sameDirectory OrElse Not fileDto.TargetPath.Equals(previousDirectory, StringComparison.OrdinalIgnoreCase) Then
                sameDirectory = False
                previousDirectory = fileDto.TargetPath
                If previousDirectory <> "" Then
                    Try
                        ' A failed directory change is logged, and the delete below is still
                        ' attempted in whatever directory the session is in.
                        ftpConnection.ChangeWorkingDirectory(previousDirectory)
                    Catch ex As Exception
                        DevLog.Write("[UtilCommon.vb].DeleteResourceFiles: ChangeWorkingDirectory", ex.Message)
                    End Try
                End If
            End If

            ' LivePath is deleted relative to the working directory. An empty LivePath is counted
            ' as a failure without contacting the server.
            Dim deletedFile As String = fileDto.LivePath
            If Not String.IsNullOrEmpty(deletedFile) Then
                Try
                    ftpConnection.DeleteFile(deletedFile)
                    deletedFiles.Add(fileDto)
                Catch ex As Exception
                    deletedFailureFiles.Add(fileDto)
                    DevLog.Write("[UtilCommon.vb].DeleteResourceFiles: delete file", String.Format("{0}, error: {1}", deletedFile, ex.Message))
                End Try
            Else
                deletedFailureFiles.Add(fileDto)
            End If
        Next
        ' Only resources with a positive published-page id can be written back. Successes become
        ' deleted with DeletedSuccess, and failures stay not deleted with DeletedFailure.
        Dim ids As List(Of Integer) = deletedFiles.Where(Function(res) res.PublishedPageId > 0).Select(Function(res) res.PublishedPageId).ToList()
        Dim failureIds As List(Of Integer) = deletedFailureFiles.Where(Function(res) res.PublishedPageId > 0).Select(Function(res) res.PublishedPageId).ToList()
        Call UpdatePublishedPages(ids, True, LogStatus.DeletedSuccess)
        Call UpdatePublishedPages(failureIds, False, LogStatus.DeletedFailure)
    End Sub

    Public Shared Sub UpdatePublishedPages(publishedPageIds As List(Of Integer), deleted As Boolean, status As LogStatus)
        ' A missing or empty list makes no database call.
        If publishedPageIds Is Nothing OrElse Not publishedPageIds.Any() Then Exit Sub
        If publishedPageIds.Count() > 0 Then
            Dim ids As String = String.Join(",", publishedPageIds.Select(Function(i) i.ToString()).ToArray())
            Call UpdatePublishedPagesToDelete(ids, deleted, status)
        End If
    End Sub

    Public Shared Function GetDeleteResourceFiles(deleteObj As Obj) As DeleteResourceDto
        Dim dto As New DeleteResourceDto
        ' Without a valid object, an empty dto is returned with no Web set and no ids.
        If deleteObj Is Nothing OrElse Not (deleteObj.Id > 0) Then Return dto
        dto.Web = deleteObj.Web
        ' Pages are the object's descendant pages, plus the object itself if it is a page, or, for
        ' a container, the detail pages using it. Each id is added once.
        Dim childPages As Objects = deleteObj.GetChildObjects(CUClass.Page, False)
        If deleteObj.ClassId = CUClass.Page Then
            childPages.Add(deleteObj)
        ElseIf deleteObj.ClassId = CUClass.Container Then
            Dim parentDetailPages As List(Of Obj) = Utility.GetParentDetailPages(deleteObj.Id)
            For Each pga As Obj In parentDetailPages
                childPages.Add(pga)
            Next
        End If

        For Each obj As Obj In childPages
            If Not dto.PageIds.Contains(obj.Id) Then dto.PageIds.Add(obj.Id)
        Next

        'Files
        If deleteObj.ClassId = CUClass.File Then
            dto.FileIds.Add(deleteObj.Id)
        Else
            Dim childFiles As Objects = deleteObj.GetChildObjects(CUClass.File, False)
            For Each obj As Obj In childFiles
                If Not dto.FileIds.Contains(obj.Id) Then dto.FileIds.Add(obj.Id)
            Next
        End If
        'Images
        If deleteObj.ClassId = CUClass.Image Then
            dto.ImageIds.Add(deleteObj.Id)
        Else
            Dim childImages As Objects = deleteObj.GetChildObjects(CUClass.Image, False)
            For Each obj As Obj In childImages
                If Not dto.ImageIds.Contains(obj.Id) Then dto.ImageIds.Add(obj.Id)
            Next
        End If

        Return dto
    End Function

    ''' <summary>
    ''' Cap nhat trang thai ko publish, xoa vat ly thanh cong
    ''' </summary>
    Public Shared Sub UpdatePublishedPagesToDelete(ids As String, deleted As Boolean, status As LogStatus)
        ' ids is a comma-separated list, and an empty one makes no call. The current contact is
        ' recorded as the user making the change.
        If String.IsNullOrEmpty(ids) Then Exit Sub
        Try
            Dim params(3) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@Ids", ids)
            params(1) = New SqlClient.SqlParameter("@Deleted", deleted)
            params(2) = New SqlClient.SqlParameter("@Status", status)
            params(3) = New SqlClient.SqlParameter("@UserId", Identity.ContactId)
            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Update_PublishedPages_To_Delete", params)
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].UpdatePublishedPagesToDelete", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Update log published value of the specified language: deleted (yes/no)
    ''' </summary>
    ''' <param name="objId">Object ID</param>
    ''' <param name="languageId">Language ID</param>
    ''' <returns>The affected rows.</returns>
    Public Shared Function UpdatePublishedPagesToDelete(ByVal objId As Integer, ByVal languageId As Integer) As Integer
        Dim result As Integer = 0
        ' Language 0 is accepted and only negatives are rejected. The procedure's scalar is
        ' returned as the affected-row count, and NULL or failure gives 0.
        If objId > 0 AndAlso languageId >= 0 Then
            Try
                Dim params(2) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@ObjId", objId)
                params(1) = New SqlClient.SqlParameter("@LanguageId", languageId)
                params(2) = New SqlClient.SqlParameter("@UserId", Identity.ContactId)

                Dim value = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Update_PublishedPages_To_Delete_ByLanguage", params)
                If value IsNot Nothing AndAlso Not Convert.IsDBNull(value) Then
                    result = Convert.ToInt32(value)
                End If
            Catch ex As Exception
                DevLog.Write(String.Format("[UtilCommon.vb].UpdatePublishedPagesToDelete({0}, {1})", objId, languageId), ex.Message)
            End Try
        End If

        Return result
    End Function

    Public Shared Sub UpdatePublishedPagesWhenObjDeleted(objId As Integer)
        Try
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@ObjId", objId)
            ' Errors are logged and not raised, so a delete can go on even if the log cannot be
            ' updated.
            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Update_Log_PublishedPages_ForDelete", params)
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].udsp_CU_Update_Log_PublishedPages_ForDelete", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Remove deleted status and unpublish status
    ''' </summary>
    Public Shared Sub UpdatePublishedPagesRemoveDeleteStatus(objId As Integer)
        Try
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@ObjId", objId)
            ' This is the reverse of the delete marking, used when an object comes back. Errors
            ' are only logged.
            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Update_Log_PublishedPages_RemoveDeleteStatus", params)
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].UpdatePublishedPagesRemoveDeleteStatus", ex.Message)
        End Try
    End Sub

    Public Shared Sub UpdatePublishedPagesToDeleteStatus(publishedPageIds As List(Of Integer), toDelete As Boolean)
        Try
            If publishedPageIds Is Nothing OrElse Not publishedPageIds.Any() Then Exit Sub
            ' The ids are joined with commas for the procedure. An empty list returns before any
            ' database call.
            Dim ids As String = String.Join(",", publishedPageIds.Select(Function(id) id.ToString()).ToArray())
            Dim params(1) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@PublishedPageIds", ids)
            params(1) = New SqlClient.SqlParameter("@ToDelete", toDelete)

            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Update_Log_PublishedPages_ToDeleteStatus", params)
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].UpdatePublishedPagesToDeleteStatus", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Change the status of old resources published to delete but the new resource has the same path and filename as the old resource published
    ''' </summary>
    ''' <param name="oldFileName">The current file name of asset</param>
    ''' <param name="oldPath">The current path of asset</param>
    ''' <param name="newFileName">The new filename</param>
    ''' <param name="newPath">The new path of asset</param>
    Public Shared Sub ChangePublishedPagesToDeleteStatus(objId As Integer, classId As Integer, oldFileName As String, oldPath As String, newFileName As String, newPath As String)
        Try
            ' Both names and paths are lower-cased, converted to forward slashes and stripped of
            ' outer slashes, so "\Img\A.PDF" and "img/a.pdf" compare equal.
            newFileName = newFileName.Trim().ToLower()
            Dim newPathTmp As String = newPath.Trim().Replace("\", "/").Trim("/".ToCharArray()).Trim().ToLower()
            Dim oldFileNameTmp As String = oldFileName.Trim().ToLower()
            Dim oldPathTmp As String = oldPath.Trim().Replace("\", "/").Trim("/".ToCharArray()).Trim().ToLower()
            If String.IsNullOrEmpty(newFileName) OrElse String.IsNullOrEmpty(oldFileNameTmp) Then Exit Sub
            ' Nothing changes when there is no name on either side or when the location is
            ' unchanged.
            If oldFileNameTmp.Equals(newFileName) AndAlso oldPathTmp.Equals(newPathTmp) Then Exit Sub

            ' Only log rows that are published and not yet deleted are considered. ToDelete is
            ' left open so that both flagged and unflagged rows return, and the rows are
            ' normalized the same way as the names.
            Dim resources As List(Of ResourceInfoDto) = GetLogPublishedPagesByObjId(objId, True, Nothing, False)
            If resources Is Nothing OrElse Not resources.Any() Then Exit Sub
            For Each dto As ResourceInfoDto In resources
                dto.FileName = dto.FileName.Trim().ToLower()
                dto.Path = dto.Path.Trim().Replace("\", "/").Trim("/".ToCharArray()).Trim().ToLower()
            Next

            Dim newFileInfo As ResourceInfoDto = resources.FirstOrDefault(Function(s) s.Path.Equals(newPathTmp, StringComparison.OrdinalIgnoreCase) AndAlso s.FileName.Equals(newFileName, StringComparison.OrdinalIgnoreCase))
            Dim oldFileInfo As ResourceInfoDto = resources.FirstOrDefault(Function(s) s.Path.Equals(oldPathTmp, StringComparison.OrdinalIgnoreCase) AndAlso s.FileName.Equals(oldFileNameTmp, StringComparison.OrdinalIgnoreCase))

            'Cancel deleting old resources published
            If newFileInfo IsNot Nothing AndAlso newFileInfo.ToDelete Then
                Dim ids As List(Of Integer) = New List(Of Integer)
                ids.Add(newFileInfo.PublishedPageId)
                Call UpdatePublishedPagesToDeleteStatus(ids, False)
            End If

            'Makes old published resource appered to delete
            If oldFileInfo IsNot Nothing AndAlso Not oldFileInfo.ToDelete Then
                Dim nextDelete As Boolean = True
                ' Images skip the shared-use check here because
                ' ChangePublishedImagesToDeleteStatus runs it once, on the original file, before
                ' calling this method for each variant.
                If classId <> CUClass.Image Then
                    Dim objIds As List(Of Integer) = GetObjIdsByFilePath(classId, oldFileNameTmp, oldPathTmp)
                    If objIds IsNot Nothing AndAlso objIds.FirstOrDefault(Function(id) Not id = objId) > 0 Then 'ignore case of media type when rename image/file
                        nextDelete = False
                    End If
                End If

                If nextDelete Then
                    Dim ids As List(Of Integer) = New List(Of Integer)
                    ids.Add(oldFileInfo.PublishedPageId)
                    Call UpdatePublishedPagesToDeleteStatus(ids, True)
                End If
            End If
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].ChangePublishedPagesToDeleteStatus", ex.Message)
        End Try
    End Sub

    Public Shared Sub ChangePublishedPagesToDeleteStatus(files As List(Of PhysicalFileDto), newFileName As String, newPath As String, languageCode As Integer)
        If files Is Nothing OrElse Not files.Any() Then Exit Sub
        For Each oldFileInfoDto As PhysicalFileDto In files
            ' Images go through the image path, which also covers their processed and alternative
            ' versions. Other classes are handled with their stored name and path directly.
            If oldFileInfoDto.ClassId = CUClass.Image Then
                ChangePublishedImagesToDeleteStatus(oldFileInfoDto, languageCode)
            Else
                Call ChangePublishedPagesToDeleteStatus(oldFileInfoDto.ObjId, oldFileInfoDto.ClassId, oldFileInfoDto.FileName, oldFileInfoDto.Path, newFileName, newPath)
            End If
        Next
    End Sub


    Public Shared Sub ChangePublishedImagesToDeleteStatus(oldFileInfoDto As PhysicalFileDto, languageCode As Integer)
        ' A missing dto or a non-positive object id does nothing.
        If oldFileInfoDto Is Nothing OrElse Not (oldFileInfoDto.ObjId > 0) Then Exit Sub
        'Get new filename when rename image
        Dim image As New Image()
        ' The language is set before loading so the filename, path and dimension properties come
        ' from that language version.
        image.LanguageCode = languageCode
        image.Load(oldFileInfoDto.ObjId)

        Dim orgFileName As String = image.Properties("Filename").Value
        Dim orgPath As String = image.Properties("Path").Value
        'large image info
        Dim largeImageChildObjectFilename As String = image.Properties("L-Filename").Value
        Dim largeImageChildObjectHeight As String = image.Properties("L-height").Value
        Dim largeImageChildObjectWidth As String = image.Properties("L-width").Value
        'alternative version 3
        Dim altChildObjectHeight As String = image.Properties("image3-height").Value
        Dim altChildObjectWidth As String = image.Properties("image3-width").Value
        'alternative version 4
        Dim alt2ChildObjectHeight As String = image.Properties("image4-height").Value
        Dim alt2ChildObjectWidth As String = image.Properties("image4-width").Value

        ' New names are built from the image's current properties, and old names from the dto's
        ' stored name and dimensions, both with the image's own naming rules. Paths go through
        ' GetTargetPathWithTemp the same way, so the pairs are comparable.
        Dim newFileName As String = image.MakeProcessedFileName(orgFileName)
        Dim newPath As String = image.PathInfo.GetTargetPathWithTemp(orgPath)
        Dim oldProcessFileName As String = image.MakeProcessedFileName(oldFileInfoDto.FileName)
        Dim oldPath As String = image.PathInfo.GetTargetPathWithTemp(oldFileInfoDto.Path)

        'rename image
        Dim objIds As List(Of Integer) = GetObjIdsByFilePath(CUClass.Image, oldFileInfoDto.FileName, oldFileInfoDto.Path)
        ' If any other object still uses the original file at its old path, nothing is marked, so
        ' shared published files are kept.
        If objIds IsNot Nothing AndAlso objIds.FirstOrDefault(Function(id) Not id = oldFileInfoDto.ObjId) > 0 Then
            Exit Sub
        End If
        Call ChangePublishedPagesToDeleteStatus(image.Id, oldFileInfoDto.ClassId, oldProcessFileName, oldPath, newFileName, newPath)
        'single version
        If image.AlternativeVersion Then
            newFileName = image.MakeAlternativeProcessedFileName(orgFileName, largeImageChildObjectWidth, largeImageChildObjectHeight)
            oldProcessFileName = image.MakeAlternativeProcessedFileName(oldFileInfoDto.FileName, oldFileInfoDto.Width, oldFileInfoDto.Height)
            Call ChangePublishedPagesToDeleteStatus(image.Id, oldFileInfoDto.ClassId, oldProcessFileName, oldPath, newFileName, newPath)
        End If

        'multi version 3
        If image.AlternativeVersion3 Then
            newFileName = image.MakeAlternativeProcessedFileName(orgFileName, altChildObjectWidth, altChildObjectHeight)
            oldProcessFileName = image.MakeAlternativeProcessedFileName(oldFileInfoDto.FileName, oldFileInfoDto.Width3, oldFileInfoDto.Height3)
            Call ChangePublishedPagesToDeleteStatus(image.Id, oldFileInfoDto.ClassId, oldProcessFileName, oldPath, newFileName, newPath)
        End If

        'multi version 4
        If image.AlternativeVersion4 Then
            newFileName = image.MakeAlternativeProcessedFileName(orgFileName, alt2ChildObjectWidth, alt2ChildObjectHeight)
            oldProcessFileName = image.MakeAlternativeProcessedFileName(oldFileInfoDto.FileName, oldFileInfoDto.Width4, oldFileInfoDto.Height4)
            Call ChangePublishedPagesToDeleteStatus(image.Id, oldFileInfoDto.ClassId, oldProcessFileName, oldPath, newFileName, newPath)
        End If

        ' The large image's name is compared raw on both sides, without the processed-name
        ' transformation.
        If Not String.IsNullOrEmpty(largeImageChildObjectFilename) Then
            Call ChangePublishedPagesToDeleteStatus(image.Id, oldFileInfoDto.ClassId, oldFileInfoDto.LargeFileName, oldPath, largeImageChildObjectFilename, newPath)
        End If
    End Sub

    Public Shared Sub DeletePublishedPages(ids As String)
        If Not String.IsNullOrEmpty(ids) Then
            Try
                Dim params(0) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@Ids", ids)
                ' Only the log rows are removed. Files on the server are not touched here.
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Delete_Log_PublishedPages", params)
            Catch ex As Exception
                DevLog.Write("[UtilCommon.vb].DeletePublishedPages", ex.Message)
            End Try
        End If
    End Sub

    Public Shared Function GetDeletedObjIdsInList(objIds As List(Of Integer)) As List(Of Integer)
        Dim result As List(Of Integer) = New List(Of Integer)()
        Try
            If objIds Is Nothing OrElse objIds.Count() <= 0 Then Return result
            Dim idStr = String.Join(",", objIds.Select(Function(id) id.ToString()).ToArray())
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@sourceObjIds", idStr)
            ' The procedure returns which of the given ids are deleted, so the result is a subset
            ' of the input.
            Using dr As SqlClient.SqlDataReader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_GetDeletedObjIdsInList", params)
                While dr.Read()
                    Dim objId = dr.GetInt32(0)
                    result.Add(objId)
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetDeletedObjIdsInList", ex.Message)
        End Try

        Return result
    End Function

    Public Shared Sub DeleteObjContentByObjIds(clientId As Integer, objIds As List(Of Integer))
        Try
            If objIds Is Nothing OrElse objIds.Count() <= 0 Then Exit Sub
            Dim contactId As Integer = Identity.ContactId
            ' The ids go as a comma-separated string with the client id and the current contact as
            ' the acting user.
            Dim idStr = String.Join(",", objIds.Select(Function(id) id.ToString()).ToArray())
            Dim params(2) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@ClientId", clientId)
            params(1) = New SqlClient.SqlParameter("@objIds", idStr)
            params(2) = New SqlClient.SqlParameter("@UserId", contactId)
            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_Delete_Data_ObjContent_By_ObjIds", params)
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].DeleteObjContentByObjIds", ex.Message)
        End Try
    End Sub

    Public Shared Function DeletePhysicalFilesByWebService(clientId As Integer, files As List(Of ResourceInfoDto), isDeleteAbsolutelyFilesWhenDeleteObject As Boolean, Optional isCleanUpFileByPath As Boolean = False) As List(Of Integer)
        ' This overload does nothing unless absolute deletion is switched on, and then passes the
        ' clean-up flag through.
        If Not isDeleteAbsolutelyFilesWhenDeleteObject Then Return New List(Of Integer)
        Return DeletePhysicalFilesByWebService(clientId, files, isCleanUpFileByPath)
    End Function

    Public Shared Function DeletePhysicalFilesByWebService(clientId As Integer, files As List(Of ResourceInfoDto)) As List(Of Integer)
        ' This overload reads the setting itself and never uses clean-up-by-path mode.
        If Not IsDeleteAbsolutelyFilesWhenDeleteObject() Then Return New List(Of Integer)
        Return DeletePhysicalFilesByWebService(clientId, files, False)
    End Function

    ''' <summary>
    ''' Use web service in intranet to delete file on web server
    ''' http://localhost:11394/UNTdataService.asmx/Document/DeletePhysicalFiles
    ''' </summary>
    Public Shared Function DeletePhysicalFilesByWebService(clientId As Integer, files As List(Of ResourceInfoDto), Optional isCleanUpFileByPath As Boolean = False) As List(Of Integer)
        ' This overload deletes without checking the setting. The gated overloads above forward to
        ' it.
        Dim deletedFileObjIdsSuccess As List(Of Integer) = New List(Of Integer)()

        If files Is Nothing OrElse Not files.Any() Then Return deletedFileObjIdsSuccess
        Dim allResources As Integer = files.Count
        Dim cursor As Integer = 0
        While (cursor < allResources)
            Try
                ' Resources are posted in batches of 100. With 250 files the batches are 0–99,
                ' 100–199 and 200–249, and the Finally step advances the cursor even when a batch
                ' fails.
                Dim part As List(Of ResourceInfoDto) = files.Skip(cursor).Take(100).ToList()
                Dim wsContent = Newtonsoft.Json.JsonConvert.SerializeObject(part)
                Dim wsRoot As String = Utility.GetSettingValue("Intranet_WS_Root")
                Dim collectFileUrl As String = String.Format("{0}/Document/DeletePhysicalFiles", wsRoot)

                Dim data As New Specialized.NameValueCollection()
                data.Add("ClientId", clientId.ToString())
                data.Add("ContactId", Identity.ContactId.ToString())
                data.Add("Content", wsContent)
                Dim webClient As New System.Net.WebClient()
                Dim resultData As Byte() = webClient.UploadValues(collectFileUrl, data)
                Dim resultRead = System.Text.Encoding.Default.GetString(resultData)
                Try
                    Dim deleteResult As List(Of DeleteFilesByWebServiceResultDto) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of DeleteFilesByWebServiceResultDto))(resultRead)
                    If deleteResult IsNot Nothing AndAlso deleteResult.Any() Then
                        ' A move to another directory counts as success. Statuses other than
                        ' success, moved and error are neither logged nor returned.
                        Dim deletedResources As List(Of DeleteFilesByWebServiceResultDto) = deleteResult.Where(Function(res) res.DeleteStatus = ResourceDeleteStatus.DeletedSuccess OrElse res.DeleteStatus = ResourceDeleteStatus.DeletedSuccessButMoveToOtherDirectory).ToList()
                        Dim deletedFailureResources As List(Of DeleteFilesByWebServiceResultDto) = deleteResult.Where(Function(res) res.DeleteStatus = ResourceDeleteStatus.DeletedError).ToList()

                        Dim deletedPagesSuccess As List(Of Integer) = Nothing
                        Dim deletedPagesFailure As List(Of Integer) = Nothing
                        Dim objIds As List(Of Integer) = deletedResources.Select(Function(res) res.ObjId).ToList()
                        Dim failureObjIds As List(Of Integer) = deletedFailureResources.Select(Function(res) res.ObjId).ToList()
                        ' Normally the log rows come straight from the reply's published-page ids.
                        ' In clean-up-by-path mode they are looked up again by object id, which
                        ' covers every log row of those objects.
                        If Not isCleanUpFileByPath Then
                            deletedPagesSuccess = deletedResources.Select(Function(res) res.PublishedPageId).ToList()
                            deletedPagesFailure = deletedFailureResources.Select(Function(res) res.PublishedPageId).ToList()
                        Else
                            If objIds.Count > 0 Then
                                Dim deletedSuccessPublishedPages As List(Of ResourceInfoDto) = GetDeletePhysicalFiles(objIds)
                                deletedPagesSuccess = deletedSuccessPublishedPages.Select(Function(f) f.PublishedPageId).ToList()
                            End If
                            If failureObjIds.Count > 0 Then
                                Dim deletedFailurePublishedPages As List(Of ResourceInfoDto) = GetDeletePhysicalFiles(failureObjIds)
                                deletedPagesFailure = deletedFailurePublishedPages.Select(Function(f) f.PublishedPageId).ToList()
                            End If
                        End If

                        Call UpdatePublishedPages(deletedPagesSuccess, True, LogStatus.DeletedSuccess)
                        Call UpdatePublishedPages(deletedPagesFailure, False, LogStatus.DeletedFailure)
                        ' The returned list gathers the object ids of successful deletions from
                        ' every batch, so an object can appear more than once.
                        deletedFileObjIdsSuccess.AddRange(objIds)
                    End If
                Catch ex As Exception
                    DevLog.Write("[UtilCommon.vb].[DeletePhysicalFilesByWebService] resolve result error", ex.Message)
                End Try
            Catch ex As Exception
                DevLog.Write("[UtilCommon.vb].DeletePhysicalFilesByWebService", ex.Message)
            Finally
                cursor = cursor + 100
            End Try
        End While

        Return deletedFileObjIdsSuccess
    End Function

    ''' <summary>
    ''' Use web service in intranet to get documents to clean up by Path
    ''' http://localhost:11394/UNTdataService.asmx/Document/GetDocumentsToCleanUp
    ''' </summary>
    Public Shared Function GetPhysicalFilesByWebService(path As String) As Dictionary(Of String, List(Of String))
        ' The path is trimmed of outer slashes, and a blank result returns Nothing without calling
        ' the service.
        Dim pathTmp As String = path.Replace("\\", "/").Trim("/".ToCharArray())
        Dim wsRoot As String = Utility.GetSettingValue("Intranet_WS_Root")
        Dim collectFileUrl As String = String.Format("{0}/Document/GetDocumentsToCleanUp", wsRoot)
        If String.IsNullOrEmpty(pathTmp) OrElse pathTmp.Trim() = "" Then Return Nothing

        Try
            Dim data As New Specialized.NameValueCollection()
            data.Add("Path", pathTmp)
            Dim webClient As New System.Net.WebClient()
            webClient.Encoding = System.Text.Encoding.UTF8
            Dim resultData As Byte() = webClient.UploadValues(collectFileUrl, data)

            Dim resultRead = System.Text.Encoding.Default.GetString(resultData)
            Dim deleteResult As GetPhysicalFilesByWebServiceDto = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GetPhysicalFilesByWebServiceDto)(resultRead)
            If deleteResult IsNot Nothing Then
                ' The reply's Documents dictionary is returned. Nothing is returned on an empty
                ' reply or a failure, which is logged.
                Return deleteResult.Documents
            End If
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetPhysicalFilesByWebService", ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Call web service to delete Intranet contents by objIds
    ''' </summary>
    Public Shared Function DeleteContentsOnIntranet(clientId As Integer, objIds As List(Of Integer)) As String
        ' An empty list returns "" without a call. A Nothing list passes this test and then fails
        ' on Select, so the Catch returns "False".
        If objIds IsNot Nothing AndAlso Not objIds.Any() Then Return String.Empty
        Try
            Dim wsRoot As String = Utility.GetSettingValue("Intranet_WS_Root")
            Dim collectFileUrl As String = String.Format("{0}/Document/DeleteContentTables", wsRoot)
            Dim strObjIds As String = String.Join(",", objIds.Select(Function(id) id.ToString()).ToArray())

            Dim data As New Specialized.NameValueCollection()
            data.Add("ClientId", clientId.ToString())
            data.Add("ContactId", Identity.ContactId.ToString())
            data.Add("ObjIds", strObjIds)
            Dim webClient As New System.Net.WebClient()
            Dim resultData As Byte() = webClient.UploadValues(collectFileUrl, data)
            ' The service's raw reply text is returned to the caller, decoded with the default
            ' encoding.
            Return System.Text.Encoding.Default.GetString(resultData)
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].DeleteContentsOnIntranet", ex.Message)
            Return Boolean.FalseString
        End Try
    End Function
#End Region

#Region "Active Content Property Definition"

    Public Shared Function RenderContentPropertySelectionDefSrc(obj As Obj) As String
        If IsActiveContentPropertyDefinition(obj) Then
            Dim src = "<iframe class=""content-property"" id=""content-property-selection-{1}"" data-objId=""{1}-selection"" src=""../ContentProperty/?propertyBasicId={0}&isSelectionDef={4}&objId={1}&objParentId={3}&languageId={2}&classId={5}""></iframe>"
            ' The selection variant always sends 0 as the parent id and True as isSelectionDef.
            Return String.Format(src, obj.Properties("ContentPropertySelectionDefID").Value, obj.Id, obj.LanguageCode, 0, True, obj.ClassId)
        End If
        Return String.Empty
    End Function

#End Region

#Region "Copy object"
    ''' <summary>
    ''' Lay tat ca cac noi dung child cua object
    ''' </summary>
    ''' <param name="objId">Object id (Page or content)</param>
    ''' <param name="includeParent">Include parent</param>
    Public Shared Function GetChildObjContents(objId As Integer, includeParent As Boolean) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim params(1) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@includeParent", includeParent)
        params(1) = New SqlClient.SqlParameter("@objId", objId)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            ' The procedure lists the content object ids under the object, with the object itself
            ' when includeParent is set. The reader is closed in the Finally block.
            dr = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Get_ChildObjContent", params)
            While dr.Read()
                result.Add(CInt(dr(0).ToString()))
            End While
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetChildContentObjIds", ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return result
    End Function

#End Region

#Region "Search"
    Public Shared Function UpdateSearchIndex(objIds As String, deleted As Boolean, contactId As Integer, languageId As Integer) As String
        Dim errorObjIds As String = String.Empty
        ' With searching disabled, nothing is sent and "" is returned, the same as "no errors".
        If Not UtilCommon.IsEnableSearching() Then Return errorObjIds
        Try
            Dim params(5) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@ClientId", 0)
            params(1) = New SqlClient.SqlParameter("@ContactId", contactId)
            params(2) = New SqlClient.SqlParameter("@ObjIds", objIds)
            params(3) = New SqlClient.SqlParameter("@LanguageId", languageId)
            params(4) = New SqlClient.SqlParameter("@Deleted", deleted)
            ' The procedure reports the ids it could not index through this output parameter. They
            ' are logged and returned.
            Dim errorObjIdsOutput As New SqlClient.SqlParameter("@ErrorObjIds", "")
            errorObjIdsOutput.Direction = ParameterDirection.Output
            params(5) = errorObjIdsOutput

            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_Save_Data_Search_Index_Obj", params)
            errorObjIds = CType(errorObjIdsOutput.Value, String)
            If Not String.IsNullOrEmpty(errorObjIds) Then
                DevLog.Write("[UtilCommon.vb].UpdateSearchIndex error with objIds:", errorObjIds)
            End If
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].UpdateSearchIndex", ex.Message)
        End Try

        Return errorObjIds
    End Function

    Public Shared Sub ProcessedSearchIndex(searchIndexObjIds As String)
        Try
            If Not String.IsNullOrEmpty(searchIndexObjIds) Then
                Dim params(1) As SqlClient.SqlParameter
                ' The ids are passed as one string, the same text the sync service returned, and
                ' marked processed for the current contact.
                params(0) = New SqlClient.SqlParameter("@SearchIndexObjIds", searchIndexObjIds)
                params(1) = New SqlClient.SqlParameter("@ContactId", Identity.ContactId)

                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_Processed_Data_Search_Index_Obj", params)
            End If
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].ProcessedSearchIndex", ex.Message)
        End Try
    End Sub

    Public Shared Function GetSearchIndexToSync() As List(Of IndexDatabaseInfoDto)
        Dim result As New List(Of IndexDatabaseInfoDto)
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@ClientId", 0)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim queryString As String = String.Format("EXEC udsp_UNDA_Get_Data_Search_Index_Obj_ToSync 0")

            ' The client id 0 is written into the command text, and rows are read through
            ' Utility.getReader. Columns must have the exact types read below or the whole read
            ' fails and is logged.
            dr = Utility.getReader(queryString.ToString())
            While dr.Read()
                Dim dto As New IndexDatabaseInfoDto()
                dto.Id = dr.GetInt32(dr.GetOrdinal("Id"))
                dto.ClientId = dr.GetInt32(dr.GetOrdinal("ClientId"))
                dto.ObjId = dr.GetInt32(dr.GetOrdinal("ObjId"))
                dto.ClassId = dr.GetInt32(dr.GetOrdinal("ClassId"))
                dto.LanguageId = dr.GetInt32(dr.GetOrdinal("LanguageId"))
                dto.ContentBasicId = dr.GetInt32(dr.GetOrdinal("ContentBasicId"))
                dto.AnbieterId = dr.GetString(dr.GetOrdinal("AnbieterId"))
                dto.FileStore = dr.GetInt32(dr.GetOrdinal("FileStore"))
                dto.Filename = dr.GetString(dr.GetOrdinal("Filename"))
                dto.Deleted = dr.GetBoolean(dr.GetOrdinal("Deleted"))
                dto.Processed = dr.GetBoolean(dr.GetOrdinal("Processed"))
                result.Add(dto)
            End While
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetSearchIndexToSync", ex.Message)
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return result
    End Function

    Public Shared Sub BuildIndex()
        Dim syncUrl As String = Utility.GetSettingValue("BuildSearchIndexURL")
        If UtilCommon.IsEnableSearching AndAlso Not String.IsNullOrEmpty(syncUrl) AndAlso Not syncUrl.Trim() = "" Then
            syncUrl = syncUrl.Trim()
            Dim webClient As New System.Net.WebClient()
            ' The build is started with an asynchronous GET and not awaited, so the caller returns
            ' at once and the outcome is not seen.
            webClient.DownloadStringAsync(New Uri(syncUrl))
        End If
    End Sub

    Public Shared Sub SyncSearchIndex()
        Try
            Dim result As List(Of IndexDatabaseInfoDto) = GetSearchIndexToSync()
            If result IsNot Nothing AndAlso result.Any() Then
                Dim count = result.Count
                Dim cursor As Integer = 0
                ' Pending entries are posted in batches of 100, and each reply is passed to
                ' ProcessedSearchIndex as the list of ids handled. One failure stops all remaining
                ' batches, because the Try encloses the whole loop.
                While (cursor < count)
                    Dim part As List(Of IndexDatabaseInfoDto) = result.Skip(cursor).Take(100).ToList()
                    Dim wsContent = Newtonsoft.Json.JsonConvert.SerializeObject(part)
                    Dim wsRoot As String = Utility.GetSettingValue("Intranet_WS_Root")
                    Dim syncUrl As String = String.Format("{0}/Searching/Sync", wsRoot)
                    Dim data As New Specialized.NameValueCollection()
                    data.Add("Content", wsContent)
                    data.Add("ContactId", Identity.ContactId.ToString())
                    Dim webClient As New System.Net.WebClient()
                    Dim resultData As Byte() = webClient.UploadValues(syncUrl, data)
                    Dim resultRead = System.Text.Encoding.Default.GetString(resultData)
                    Call ProcessedSearchIndex(resultRead)
                    cursor = cursor + 100
                End While
            End If
        Catch ex As Exception
            DevLog.Write("SyncSearchIndex", ex.Message)
        End Try
    End Sub

    Public Shared Sub SyncTrackingData()
        Dim wsRoot As String = Utility.GetSettingValue("Intranet_WS_Root")
        Dim syncUrl As String = String.Format("{0}/TrackingSync/StartSync", wsRoot)

        ' The tracking sync is only triggered when EnableSyncTracking is on, again as a
        ' fire-and-forget GET.
        If IsEnableSyncTracking() AndAlso Not String.IsNullOrEmpty(syncUrl) AndAlso Not syncUrl.Trim() = "" Then
            syncUrl = syncUrl.Trim()
            Try
                Using webClient = New System.Net.WebClient()
                    webClient.DownloadStringAsync(New Uri(syncUrl))
                End Using
            Catch ex As Exception
                DevLog.Write("SyncTrackingData", ex.Message)
            End Try
        End If
    End Sub

    Public Shared Sub SyncAndBuildSearchIndex()
        Try
            If IsEnableSearching() Then
                ' Pending index entries are sent before the rebuild is triggered, and both run
                ' only when searching is enabled.
                SyncSearchIndex()
                BuildIndex()
            End If
        Catch ex As Exception
            DevLog.Write("SyncAndBuildSearchIndex", ex.Message)
        End Try
    End Sub

    Public Shared Function IsEnableSearching() As Boolean
        Dim result As Boolean = False
        Dim syncKey As String = Utility.GetSettingValue("EnableSearching")
        ' Only "1" or "true", in any case and after trimming, enables searching.
        If Not String.IsNullOrEmpty(syncKey) AndAlso Not syncKey.Trim() = "" Then
            syncKey = syncKey.Trim()
            If syncKey = "1" OrElse syncKey.ToLower() = "true" Then
                result = True
            End If
        End If

        Return result
    End Function

    Public Shared Function IsEnableSyncTracking() As Boolean
        Dim result As Boolean = False
        Dim syncKey As String = Utility.GetSettingValue("EnableSyncTracking")
        ' The same rule applies to EnableSyncTracking.
        If Not String.IsNullOrEmpty(syncKey) AndAlso Not syncKey.Trim() = "" Then
            syncKey = syncKey.Trim()
            If syncKey = "1" OrElse syncKey.ToLower() = "true" Then
                result = True
            End If
        End If

        Return result
    End Function

#End Region

#Region "Publish related pages of objects"
    Public Shared Function OverviewPageToPublish(obj As Obj) As List(Of Integer)
        ' The object's id is used as the page id when looking up related lists.
        Dim relatedPageIds = RelatedContentList(obj.Id)
        Dim overviewPages As New List(Of Integer)

        If (relatedPageIds.Count > 0) Then
            Dim sql As String = "SELECT TOP 1 obj_id  FROM dbo.GetDirectParentObjects(3, {0})"
            For Each pageId In relatedPageIds
                ' For each related list the first direct parent of class 3 is taken as its
                ' overview page, and lists without one are skipped.
                Dim overviewPageId = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, String.Format(sql, pageId))
                If overviewPageId IsNot Nothing Then overviewPages.Add(CInt(overviewPageId))
            Next
        End If

        Return overviewPages
    End Function

    ''' <summary>
    ''' Correct the publishing meta data of pending documents/images/pages by udsp_CU_Update_Log_PublishedPages_UnwantDelete
    ''' </summary>
    Public Shared Function UpdateUnwantDeleteInLogPublish() As Boolean
        Dim result As Boolean = False

        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@UserId", Identity.ContactId)
        Try
            ' The existing inline note explains why failure also returns True. Failures are still
            ' logged.
            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_CU_Update_Log_PublishedPages_UnwantDelete", params)
            result = True
        Catch ex As Exception
            DevLog.Write("UtilCommon.UpdateUnwantDeleteInLogPublish()", ex.Message)

            result = True ' Return true to remove setting EnableUpdatingLogPublished in the database
        End Try

        Return result
    End Function

#End Region

    Public Shared Function GetUndaSetting(settingKey As String, clientId As Integer, webId As Integer) As String
        Dim result As String = ""
        Dim params(2) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@SettingKey", SqlDbType.NVarChar)
        params(0).Value = settingKey
        params(1) = New SqlClient.SqlParameter("@ClientId", SqlDbType.Int)
        params(1).Value = clientId
        params(2) = New SqlClient.SqlParameter("@WebId", SqlDbType.Int)
        params(2).Value = webId

        Try
            ' A NULL result becomes "" through ToString, the same as a missing or failed lookup.
            Dim value = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_UNDA_GetUndaSetting", params)
            If value IsNot Nothing Then result = value.ToString()
        Catch ex As Exception
            result = ""
        End Try

        Return result
    End Function

#Region "Request Form/Query string"
    Public Shared Function GetQueryString(ByVal queryString As String, ByVal defaultValue As String) As String
        If HttpContext.Current IsNot Nothing Then
            Dim currentContext As HttpContext = HttpContext.Current
            ' The default is used only when the key is absent. A key present with an empty value
            ' returns "".
            If currentContext.Request.QueryString(queryString) IsNot Nothing Then
                Return currentContext.Request.QueryString(queryString)
            End If
        End If

        Return defaultValue
    End Function

    Public Shared Function GetQueryString(ByVal queryString As String, ByVal defaultValue As Integer) As Integer
        Dim iResult As Integer = defaultValue
        ' A missing or non-numeric value gives the default. TryParse sets 0 on failure, so the
        ' default is assigned again.
        If Not Integer.TryParse(GetQueryString(queryString, String.Empty), iResult) Then iResult = defaultValue
        Return iResult
    End Function

    Public Shared Function GetRequestForm(ByVal formField As String, ByVal defaultValue As String) As String
        If HttpContext.Current IsNot Nothing Then
            Dim currentContext As HttpContext = HttpContext.Current
            ' Same rule as GetQueryString, applied to posted form fields.
            If currentContext.Request.Form(formField) IsNot Nothing Then
                Return currentContext.Request.Form(formField)
            End If
        End If

        Return defaultValue
    End Function

    Public Shared Function GetRequestForm(ByVal formField As String, ByVal defaultValue As Integer) As Integer
        Dim iResult As Integer = defaultValue
        If Not Integer.TryParse(GetRequestForm(formField, String.Empty), iResult) Then iResult = defaultValue
        Return iResult
    End Function

    Public Shared Function GetRequestForm(ByVal formField As String, ByVal defaultValue As DateTime) As DateTime
        Dim iResult As DateTime = defaultValue
        ' Dates are parsed with the current culture, so the expected format follows the server's
        ' culture settings.
        If Not DateTime.TryParse(GetRequestForm(formField, String.Empty), iResult) Then iResult = defaultValue
        Return iResult
    End Function
#End Region

#Region "CheckObjectEntryType_InCUList"
    Public Shared Function CheckObjectEntryTypeInCuList(objPageId As Integer, objFieldName As String, level As Integer) As Boolean
        Dim result As Boolean = False
        Dim params(3) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@ObjPageId", SqlDbType.Int)
        params(0).Value = objPageId
        params(1) = New SqlClient.SqlParameter("@ObjFieldName", SqlDbType.NVarChar)
        params(1).Value = objFieldName
        params(2) = New SqlClient.SqlParameter("@Level", SqlDbType.Int)
        params(2).Value = level

        ' The scalar is read with Boolean.TryParse, so the function must return a bit. A bit
        ' arrives as "True" or "False", while a numeric 1 would read as False.
        Dim returnValue = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, "Select [dbo].[udfn_UNDA_CheckObjEntryType_InCUList_ByFieldName](@ObjPageId, @ObjFieldName, @Level)", params)
        If returnValue IsNot Nothing Then
            Boolean.TryParse(returnValue.ToString(), result)
        End If
        Return result
    End Function
#End Region

#Region "Publish Website By ObjPublishWebObject"
    Public Shared Function GetWebIdOrPublishWebObjectId(page As Obj, webId As Integer) As Integer
        Dim resultValue As Integer = webId
        Dim resultPublishWebObjectId As Integer = 0
        If page IsNot Nothing Then
            ' A positive PublishWebObject property on the page replaces the given web id.
            ' Otherwise the given id is returned.
            Integer.TryParse(page.Properties("PublishWebObject").Value, resultPublishWebObjectId)
            If resultPublishWebObjectId > 0 Then
                resultValue = resultPublishWebObjectId
            End If
        End If
        Return resultValue
    End Function
#End Region

    Public Shared Function GetObjIdByNameOrId(nameOrId As String) As Integer
        Dim resultObjId As Integer = 0
        If Not String.IsNullOrEmpty(nameOrId) Then
            ' Numeric text is converted with CInt, so "12" gives 12. Any other text is looked up
            ' as an object name.
            If IsNumeric(nameOrId) Then
                resultObjId = CInt(nameOrId)
            Else
                Dim obj As New Obj()
                obj.LoadByName(nameOrId)
                If obj IsNot Nothing Then
                    resultObjId = obj.Id
                End If
            End If
        End If
        Return resultObjId
    End Function

    Public Shared Sub ResetContactLoginForm(contactId As String, formId As String, Optional password As String = "")
        Try
            Dim arParam(2) As SqlClient.SqlParameter
            arParam(0) = New SqlClient.SqlParameter("@ContactId", contactId)
            arParam(1) = New SqlClient.SqlParameter("@FormId", formId)
            arParam(2) = New SqlClient.SqlParameter("@Password", password)

            Using objConnection As New SqlClient.SqlConnection(Utility.ConnString)
                ' The procedure resets the contact's login for the form. An empty password is the
                ' default, and errors are only logged.
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(objConnection,
                                                                           CommandType.StoredProcedure, "NL_Reset_Contact_LoginForm", arParam)
            End Using
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].ResetContactLoginForm", ex.Message)
        End Try
    End Sub

#Region "Contact Login Form"
    Public Shared Function GetLinkInfo(objLinkId As Integer, ByRef description As String, Optional preview As Boolean = False, Optional isMail As Boolean = True) As String
        description = String.Empty
        Dim url As String = String.Empty
        Try
            Dim objLink As New Link
            objLink.Load(objLinkId)
            ' Preview and mail mode are set on the link and its target page before Url is read, so
            ' the address is built for that mode.
            objLink.Preview = preview
            objLink.IsMail = isMail
            objLink.TargetPage.IsMail = isMail
            url = objLink.Url
            description = objLink.Properties("Description").Value
        Catch ex As Exception
            DevLog.Write("[UtilCommon.vb].GetLinkInfo", ex.Message)
        End Try

        Return url
    End Function

    Public Shared Sub CheckAndSendWelcomeNewsletter(contactId As Integer, formId As Integer, languageId As Integer, type As String)
        ' The welcome container is found by name, "nl_registration_" plus type and form id. Its
        ' Notification_NL_ObjectID field must hold a positive newsletter id.
        Dim containerName As String = String.Format("nl_registration_{0}_{1}", type, formId)
        Dim welcomeNewsletterContainer As New Container
        welcomeNewsletterContainer.LoadByName(containerName)
        Dim newsletterId As Integer = 0
        If Integer.TryParse(welcomeNewsletterContainer.Fields("Notification_NL_ObjectID").Value, newsletterId) AndAlso newsletterId > 0 Then
            Dim deliveryId As Integer = Delivery.GetLatestDeliveryId(newsletterId, languageId)

            ' An existing latest delivery for this newsletter and language only gets the contact
            ' added as ReadyToSend.
            If deliveryId > 0 Then
                Delivery.InsertDeliveryContact(deliveryId, contactId, DeliveryStatus.ReadyToSend)
            Else
                Dim newsletter As New Obj(newsletterId)
                ' Otherwise a delivery with no contacts is created first so that it has a
                ' DeliveryID. The contact is added next, then the mail template is built, and the
                ' status is set to ReadyToSend last.
                Dim NewsletterDelivery As New Delivery(newsletter)
                NewsletterDelivery.Type = DeliveryType.Newsletter
                NewsletterDelivery.CreateDeliveryWithoutContact(languageId)
                NewsletterDelivery.LanguageID = languageId
                Delivery.InsertDeliveryContact(NewsletterDelivery.DeliveryID, contactId, DeliveryStatus.ReadyToSend)
                NewsletterDelivery.CreateMailTemplate()
                NewsletterDelivery.Status = DeliveryStatus.ReadyToSend
            End If
        End If
    End Sub
#End Region
End Class
