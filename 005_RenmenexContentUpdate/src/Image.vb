' Represents a content-managed image whose settings live in the property collection inherited from
' Obj, and turns it into HTML tags, source URLs and resized files on disk. When the "scaleimages"
' setting is non-empty, reading Src runs ProcessImage. ProcessImage builds target names from the
' stored width, height and format, writes any missing files into the cuimgpath folder beside the
' original, and returns a URL to them. Every resized or watermarked file comes from CreateImage,
' which scales with System.Drawing, can stamp text and a logo from a WatermarkConfig, and encodes
' as GIF, PNG or JPEG. That config is shared through mWatermarkConfig, and Exists and
' DeleteProperty query the object property tables directly.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports Renmenex.Utility
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports ImageManipulation

Public Class Image
  Inherits Obj
  ''' <summary>
  ''' Name of the folder, created next to the original image file, that receives every generated
  ''' size; preview URLs also use it as a relative prefix.
  ''' </summary>
  Public Const generatedImagePath As String = "cuimgpath"

  Private mLegend As String
  ''' <summary>
  ''' Zero means "not loaded yet", so the Width getter reads the property on first access; the same
  ''' holds for mHeight and for an empty mFormat.
  ''' </summary>
  Private mWidth As Integer
  Private mHeight As Integer
  Private mFormat As String = ""
  ''' <summary>
  ''' Config used by CreateImage when stamping watermarks; when it is Nothing, CreateImage
  ''' deserializes the "WatermarkConfig" setting into it.
  ''' </summary>
  Private mWatermarkConfig As WatermarkConfig

  Public Overloads ReadOnly Property Tag() As String
    Get
      Dim s As String = ""
      Dim id As String = ""
      ' In edit mode the tag is preceded by an edit-link icon and gets an id so the editor can
      ' find it.
      If EditMode Then
        id = " id=""" & ObjName & """"
        s = "<a href=""" & PathInfo.EditPath & """ target=""edit"" ><img src=""" & Web.TemplateServer & "/contentupdate/tool/img/cu.gif"" border=""0"" /></a>"
      End If
      If FileName <> "" Then
        s &= "<img src=""" & Src & """ alt=""" & System.Net.WebUtility.HtmlEncode(Properties("Legend").Value) & """  border=""0"" " & id & " />"
      Else
        s = ""
      End If
      Return s
    End Get
  End Property

  ''' <summary>
  ''' Same markup as Tag, but built from the alternative file; the alt text still comes from the
  ''' shared Legend property.
  ''' </summary>
  Public Overloads ReadOnly Property AlternativeTag() As String
    Get
      Dim s As String = ""
      Dim id As String = ""
      If EditMode Then
        id = " id=""" & ObjName & """"
        s = "<a href=""" & PathInfo.EditPath & """ target=""edit"" ><img src=""" & Web.TemplateServer & "/contentupdate/tool/img/cu.gif"" border=""0"" /></a>"
      End If
      If AlternativeFileName <> "" Then
        s &= "<img src=""" & AlternativeSrc & """ alt=""" & System.Net.WebUtility.HtmlEncode(Properties("Legend").Value) & """  border=""0"" " & id & " />"
      Else
        s = ""
      End If
      Return s
    End Get
  End Property

  Public ReadOnly Property Path() As String
    Get
      Return PathInfo.Path
    End Get
  End Property
  Public Property Width() As Integer
    Get
      ' Any non-empty property value is parsed with CInt, which throws on non-numeric text;
      ' setting 0 makes the next read fall back to the property again.
      If mWidth = 0 Then
        If Properties("Width").Value <> "" Then mWidth = CInt(Properties("Width").Value)
      End If
      Return mWidth
    End Get
    Set(ByVal Value As Integer)
      mWidth = Value
    End Set
  End Property
  Public Property Height() As Integer
    Get
      If mHeight = 0 Then
        If Properties("Height").Value <> "" Then mHeight = CInt(Properties("Height").Value)
      End If
      Return mHeight
    End Get
    Set(ByVal Value As Integer)
      mHeight = Value
    End Set
  End Property
  Public Property Format() As String
    Get
      If mFormat = "" Then
        If Properties("Format").Value <> "" Then mFormat = Properties("Format").Value
      End If
      Return mFormat
    End Get
    Set(ByVal Value As String)
      mFormat = Value
    End Set
  End Property
  Public ReadOnly Property Src() As String
    Get
      ' Reading Src can have side effects: with scaling on, ProcessedSrc runs ProcessImage and may
      ' create files on disk.
      If Utility.GetSettingValue("scaleimages") <> "" Then
        Return ProcessedSrc
      Else
        Return PathInfo.Source
      End If
    End Get
  End Property
  Public ReadOnly Property AlternativeSrc() As String
    Get
      ' Without a main file name there is nothing to substitute in the source URL, so the bare
      ' alternative name is returned.
      If String.IsNullOrEmpty(FileName) Then
        Return AlternativeFileName
      Else
        Return PathInfo.Source.Replace(FileName, AlternativeFileName)
      End If
    End Get
  End Property
  Public ReadOnly Property AlternativeWatermarkSrc() As String
    Get
      Try
        Dim altWatermarkFileName As String
        ' With scaling on, the generated watermark name is used (prefixed for preview); otherwise
        ' the uploaded L-filename is used.
        If Utility.GetSettingValue("scaleimages") <> "" Then
          Dim prefix As String = ""
          If Preview Then prefix = "cuimgpath/"
          altWatermarkFileName = prefix & AlternativeWatermarkFileName
        Else
          altWatermarkFileName = Properties("L-filename").Value
        End If
        If String.IsNullOrEmpty(FileName) Then
          Return altWatermarkFileName
        Else
          ' After swapping the file name, the image folder in the Path property is replaced by the
          ' watermark output folder, matching where AlternativeWatermarkedPath writes the file.
          Return PathInfo.Source.Replace(FileName, altWatermarkFileName).Replace(Properties("Path").Value, Properties("ImageGenerationPathWatermark").Value)
        End If
      Catch ex As Exception
        DevLog.Write("Image.vb", ex.Message)
        Return ""
      End Try
    End Get
  End Property
  Public Property Legend() As String
    Get
      ' Read from the property on every access, so the field only caches the last value; when
      ' HtmlEncode is set, the encoded text is returned.
      mLegend = Properties("Legend").Value
      If HtmlEncode Then
        mLegend = Utility.EncodeToHtml(mLegend)
      End If
      Return mLegend
    End Get
    Set(ByVal Value As String)
      mLegend = Value
      Properties("Legend").Value = mLegend
    End Set
  End Property

  Public Property FileName() As String
    Get
      ' The getter reads PathInfo while the setter writes the "filename" property, so
      ' PreviewFileName can change what this returns without touching the property.
      Return PathInfo.FileName
    End Get
    Set(ByVal Value As String)
      Properties("filename").Value = Value
    End Set
  End Property
  Public Property AlternativeFileName() As String
    Get
      ' With scaling on, the name is computed from the L-width/L-height sizes instead of the
      ' stored L-filename, and preview adds the cuimgpath/ folder prefix.
      If Utility.GetSettingValue("scaleimages") <> "" Then
        Dim prefix As String = ""
        If Preview Then prefix = "cuimgpath/"
        Return prefix & AlternativeProcessedFileName
      Else
        Return Properties("L-filename").Value
      End If
    End Get
    Set(ByVal Value As String)
      Properties("L-filename").Value = Value
    End Set
  End Property
  Public ReadOnly Property AlternativeVersion() As Boolean
    Get
      ' An L-sized version is wanted when either L dimension is set, or when "uploadonly" holds
      ' "2".
      If Properties("L-height").Value <> "" Or Properties("L-width").Value <> "" Or Properties("uploadonly").Value = "2" Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property
  Public ReadOnly Property AlternativeVersion3() As Boolean
    Get
      If Properties("image3-height").Value <> "" Or Properties("image3-width").Value <> "" Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property
  Public ReadOnly Property AlternativeVersion4() As Boolean
    Get
      If Properties("image4-height").Value <> "" Or Properties("image4-width").Value <> "" Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property
  Public WriteOnly Property PreviewFileName() As String
    Set(ByVal Value As String)
      PathInfo.FileName = Value
    End Set
  End Property
  ''' <summary>
  ''' Case-insensitive: "gif" and "png" keep their own extension, and anything else, including an
  ''' empty Format, becomes ".jpg".
  ''' </summary>
  Public ReadOnly Property ProcessedFileExtension() As String
    Get
      If Format.ToUpper = "GIF" Then
        Return ".gif"
      ElseIf Format.ToUpper = "PNG" Then
        Return ".png"
      End If
      Return ".jpg"
    End Get
  End Property
  Public ReadOnly Property ProcessedFileName() As String
    Get
      ' For example, "photo.jpg" with Width 300, Height 200 and no Format gives
      ' "photo300x200.jpg".
      Return MakeProcessedFileName(FileName)
    End Get
  End Property
  Public ReadOnly Property ProcessedPath() As String
    Get
      Dim s As String = ""
      ' Empty when there is no file name, so callers that test File.Exists on it get False and
      ' regenerate.
      If FileName IsNot Nothing AndAlso Not FileName.Equals("") Then
        s = PathInfo.LocalPath.Replace(FileName, generatedImagePath & "/" & ProcessedFileName)
      End If
      Return s
    End Get
  End Property
  Public ReadOnly Property ProcessedSrc() As String
    Get
      Dim s As String = ""
      ProcessImage()
      ' Preview URLs need the generated folder prefix; published URLs simply swap the file name
      ' for the processed name.
      If Preview Then s = generatedImagePath & "/"
      ' ProcessImage runs first, so the file this URL points to is created when it is missing.
      Return PathInfo.Source.Replace(PathInfo.FileName, s & ProcessedFileName)
    End Get
  End Property

  Public ReadOnly Property AlternativeProcessedFileName() As String
    Get
      Dim lw As String = Properties("l-width").Value
      Dim lh As String = Properties("l-height").Value
      ' Each AlternativeProcessedFileName variant differs only in which width/height property pair
      ' feeds MakeAlternativeProcessedFileName.
      Return MakeAlternativeProcessedFileName(FileName, lw, lh)
    End Get
  End Property
  Public ReadOnly Property AlternativeProcessedFileName3() As String
    Get
      Dim lw As String = Properties("image3-width").Value
      Dim lh As String = Properties("image3-height").Value
      Return MakeAlternativeProcessedFileName(FileName, lw, lh)
    End Get
  End Property
  Public ReadOnly Property AlternativeProcessedFileName4() As String
    Get
      Dim lw As String = Properties("image4-width").Value
      Dim lh As String = Properties("image4-height").Value
      Return MakeAlternativeProcessedFileName(FileName, lw, lh)
    End Get
  End Property
  Public ReadOnly Property AlternativeProcessedPath() As String
    Get
      Dim picname As String = PathInfo.LocalPath.Replace(FileName, generatedImagePath & "/" & AlternativeProcessedFileName)
      Return picname
    End Get
  End Property

  ''' <summary>
  ''' True when either watermark dimension is set; a failing property lookup is logged and treated
  ''' as "no watermark version".
  ''' </summary>
  Public ReadOnly Property WatermarkVersion() As Boolean
    Get
      Try
        If Properties("watermark-height").Value <> "" Or Properties("watermark-width").Value <> "" Then
          Return True
        Else
          Return False
        End If
      Catch ex As Exception
        DevLog.Write("Image.vb", ex.Message)
        Return False
      End Try
    End Get
  End Property

  Public ReadOnly Property WatermarkVersionExists() As Boolean
    Get
      Try
        Dim watermarkPath As String = AlternativeWatermarkedPath
        ' An empty path means AlternativeWatermarkedPath failed, so the file is reported as
        ' missing.
        If String.IsNullOrEmpty(watermarkPath) Then Return False
        Return IO.File.Exists(watermarkPath)
      Catch ex As Exception
        DevLog.Write("Image.vb", ex.Message)
        Return False
      End Try
    End Get
  End Property

  Public ReadOnly Property AlternativeWatermarkFileName() As String
    Get
      Try
        Dim lw As String = Properties("watermark-width").Value
        Dim lh As String = Properties("watermark-height").Value
        Return MakeAlternativeProcessedFileName(FileName, lw, lh)
      Catch ex As Exception
        DevLog.Write("Image.vb", ex.Message)
        Return ""
      End Try
    End Get
  End Property

  Public ReadOnly Property AlternativeWatermarkedPath() As String
    Get
      Try
        ' Unlike the other alternative paths, this one does not use cuimgpath: the whole Path
        ' folder is replaced by the ImageGenerationPathWatermark folder. Slashes are normalised
        ' first so the Replace matches paths written with either separator.
        Dim altPic As String = PathInfo.LocalPath.Replace(FileName, AlternativeWatermarkFileName)
        altPic = altPic.Replace("\", "/")
        Dim imagePath As String = Properties("Path").Value.Replace("\", "/")
        altPic = altPic.Replace(imagePath, Properties("ImageGenerationPathWatermark").Value)
        Return altPic
      Catch ex As Exception
        ' Any failure yields an empty string, which WatermarkVersionExists treats as "not
        ' generated".
        Return String.Empty
      End Try
    End Get
  End Property

  Public ReadOnly Property AlternativeProcessedPath3() As String
    Get
      Dim picname As String = PathInfo.LocalPath.Replace(FileName, generatedImagePath & "/" & AlternativeProcessedFileName3)
      Return picname
    End Get
  End Property

  Public ReadOnly Property AlternativeProcessedPath4() As String
    Get
      Dim picname As String = PathInfo.LocalPath.Replace(FileName, generatedImagePath & "/" & AlternativeProcessedFileName4)

      Return picname
    End Get
  End Property

  Public Sub ProcessImage()
    ProcessImage(False)
  End Sub
  ''' <summary>
  ''' Resizes another file in the same folder as this image and returns its URL under
  ''' AbsoluteTemplatePath, or an empty string when the source file is missing. The output extension
  ''' and format still come from this image's Format, not from the given file.
  ''' </summary>
  Public Function ProcessImage(ByVal processFilename As String, ByVal width As Integer, ByVal height As Integer) As String
    Dim imgFormat As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg

    If ProcessedFileExtension = ".gif" Then
      imgFormat = System.Drawing.Imaging.ImageFormat.Gif
    ElseIf ProcessedFileExtension = ".png" Then
      imgFormat = System.Drawing.Imaging.ImageFormat.Png
    End If

    Dim resultPath As String = String.Empty


    If processFilename IsNot Nothing AndAlso Not processFilename.Equals("") Then
      Dim name As String = processFilename
      If System.IO.Path.GetExtension(processFilename) <> "" Then name = processFilename.Replace(System.IO.Path.GetExtension(processFilename), "")
      ' For example, "banner.png" resized to 120x60 on an image whose Format is empty becomes
      ' "banner120x60.jpg".
      name = name & width & "x" & height & ProcessedFileExtension

      Dim p As String = String.Empty
      ' The folder is found by removing this image's own file name from its local path; with no
      ' file name, LocalPath is used as the folder.
      If String.IsNullOrEmpty(FileName) Then
        p = PathInfo.LocalPath
      Else
        p = PathInfo.LocalPath.Replace(FileName, "")
      End If

      Dim targetImagePath As String = p & generatedImagePath & "/" & name
      Dim sourceImagePath As String = p & processFilename
      If IO.File.Exists(sourceImagePath) Then
        ' The generated folder must exist before CreateImage saves into it.
        If Not Directory.Exists(p & generatedImagePath) Then
          Directory.CreateDirectory(p & generatedImagePath)
        End If
        CreateImage(sourceImagePath, targetImagePath, imgFormat, width, height, True)
        resultPath = PathInfo.AbsoluteTemplatePath & generatedImagePath & "/" & name
      End If
    End If
    Return resultPath
  End Function

  ''' <summary>
  ''' Returns an empty string for a null, empty or blank name, so no dimensions or extension are
  ''' appended in that case.
  ''' </summary>
  Public Function MakeProcessedFileName(ByVal fName As String) As String
    Dim name As String = ""
    If Not String.IsNullOrEmpty(fName) AndAlso fName.Trim() <> "" Then
      name = fName
      If System.IO.Path.GetExtension(fName) <> "" Then name = fName.Replace(System.IO.Path.GetExtension(fName), "")
      name = name & Width & "x" & Height & ProcessedFileExtension
    End If
    Return name
  End Function

  Public Function MakeAlternativeProcessedFileName(ByVal fName As String, ByVal lw As String, ByVal lh As String) As String
    Dim name As String = String.Empty
    If Not String.IsNullOrEmpty(fName) Then
      name = fName
      If System.IO.Path.GetExtension(fName) <> "" Then name = fName.Replace(System.IO.Path.GetExtension(fName), "")
    End If
    ' Blank sizes become "0", so "photo.png" with lw "" and lh "150" and Format "PNG" gives
    ' "photo0x150.png"; a Nothing size is not replaced and adds no text.
    If lw IsNot Nothing AndAlso lw.Trim() = "" Then lw = "0"
    If lh IsNot Nothing AndAlso lh.Trim() = "" Then lh = "0"
    name = name & lw & "x" & lh & ProcessedFileExtension
    Return name
  End Function

  ''' <summary>
  ''' Stores the given config, or one loaded from the "WatermarkConfig" setting, in mWatermarkConfig
  ''' for CreateImage to use. It then builds the watermarked file from the L dimensions at the
  ''' watermark path when that file is missing or forceProcess is set.
  ''' </summary>
  Public Sub ProcessImageWatermark(ByVal forceProcess As Boolean, ByVal watermark As WatermarkConfig)
    If watermark Is Nothing Then watermark = JsonConvert.DeserializeObject(Of WatermarkConfig)(Utility.GetSettingValue("WatermarkConfig"))
    mWatermarkConfig = watermark

    Dim imgFormat As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg
    If ProcessedFileExtension = ".gif" Then
      imgFormat = System.Drawing.Imaging.ImageFormat.Gif
    ElseIf ProcessedFileExtension = ".png" Then
      imgFormat = System.Drawing.Imaging.ImageFormat.Png
    End If

    If AlternativeVersion Then
      If forceProcess OrElse Not IO.File.Exists(AlternativeWatermarkedPath) Then
        Dim lh As Integer, lw As Integer
        If Properties("L-height").Value <> "" Then lh = CInt(Properties("L-height").Value)
        If Properties("L-width").Value <> "" Then lw = CInt(Properties("L-width").Value)
        CreateImage(PathInfo.LocalPath, AlternativeWatermarkedPath, imgFormat, lw, lh, True, True)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Generates, in order, the main scaled file, the watermark version and the L, image3 and image4
  ''' versions. Each is skipped when its file already exists, unless forceProcess is set.
  ''' </summary>
  Public Sub ProcessImage(ByVal forceProcess As Boolean)
    Dim imgFormat As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg

    If ProcessedFileExtension = ".gif" Then
      imgFormat = System.Drawing.Imaging.ImageFormat.Gif
    ElseIf ProcessedFileExtension = ".png" Then
      imgFormat = System.Drawing.Imaging.ImageFormat.Png
    End If

    If forceProcess OrElse Not IO.File.Exists(ProcessedPath) Then

      ' Only this block creates the generated folder; the L, image3 and image4 files go into the
      ' same folder and rely on it already existing.
      If Not Directory.Exists(PathInfo.LocalPath.Replace(FileName, generatedImagePath)) Then
        Directory.CreateDirectory(PathInfo.LocalPath.Replace(FileName, generatedImagePath))
      End If
      CreateImage(PathInfo.LocalPath, ProcessedPath, imgFormat, Width, Height, True)

    End If
    If WatermarkVersion Then
      Try
        If forceProcess OrElse Not IO.File.Exists(AlternativeWatermarkedPath) Then
          Dim s As Integer, m As Integer
          If Properties("watermark-height").Value <> "" Then s = CInt(Properties("watermark-height").Value)
          If Properties("watermark-width").Value <> "" Then m = CInt(Properties("watermark-width").Value)

          ' The old file is deleted first because CreateImage with a watermark may return without
          ' writing (source narrower than the requested width). Without this, a stale watermark
          ' file would survive a forced run.
          If IO.File.Exists(AlternativeWatermarkedPath) Then
            IO.File.Delete(AlternativeWatermarkedPath)
          End If

          CreateImage(PathInfo.LocalPath, AlternativeWatermarkedPath, imgFormat, m, s, True, True)
        End If
      Catch ex As Exception
        ' Watermark failures are logged with stack traces and swallowed, so the alternative
        ' versions below are still produced.
        Dim logId As Integer = DevLog.Write("Image.vb - ProcessImage()", ex.Message)
        DevLog.Append(logId, ex.StackTrace)
        If ex.InnerException IsNot Nothing Then
          DevLog.Append(logId, ex.InnerException.Message)
          DevLog.Append(logId, ex.InnerException.StackTrace)
        End If
      End Try


    End If


    If AlternativeVersion Then
      If forceProcess OrElse Not IO.File.Exists(AlternativeProcessedPath) Then
        ' A missing dimension stays 0, which CreateImage treats as unbounded on that axis.
        Dim lh As Integer, lw As Integer
        If Properties("L-height").Value <> "" Then lh = CInt(Properties("L-height").Value)
        If Properties("L-width").Value <> "" Then lw = CInt(Properties("L-width").Value)
        CreateImage(PathInfo.LocalPath, AlternativeProcessedPath, imgFormat, lw, lh, True)
      End If
    End If
    If AlternativeVersion3 Then
      If forceProcess OrElse Not IO.File.Exists(AlternativeProcessedPath3) Then
        Dim lh As Integer, lw As Integer
        If Properties("image3-height").Value <> "" Then lh = CInt(Properties("image3-height").Value)
        If Properties("image3-width").Value <> "" Then lw = CInt(Properties("image3-width").Value)
        CreateImage(PathInfo.LocalPath, AlternativeProcessedPath3, imgFormat, lw, lh, True)
      End If
    End If
    If AlternativeVersion4 Then
      If forceProcess OrElse Not IO.File.Exists(AlternativeProcessedPath4) Then
        Dim lh As Integer, lw As Integer
        If Properties("image4-height").Value <> "" Then lh = CInt(Properties("image4-height").Value)
        If Properties("image4-width").Value <> "" Then lw = CInt(Properties("image4-width").Value)
        CreateImage(PathInfo.LocalPath, AlternativeProcessedPath4, imgFormat, lw, lh, True)
      End If
    End If

  End Sub
  ''' <summary>
  ''' Returns True when some object with class id 6 has a Filename property equal to filename and
  ''' also a templatepath property equal to templatepath. Null arguments are sent as empty strings,
  ''' and the reader is closed on both outcomes.
  ''' </summary>
  Public Shared Function Exists(ByVal filename As String, ByVal templatepath As String) As Boolean
    Dim reader As SqlDataReader
    Dim sql As String = ""

    sql = "SELECT OBJ.obj_id "
    sql += "FROM OBJ LEFT OUTER JOIN "
    sql += "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN "
    sql += "OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id "
    sql += "WHERE     (OBJ.obj_class_id = 6) AND (OBJ_PROP_FIELD.propertyname = 'Filename') AND (OBJ_PROP_VALUE.[value] = @filename) AND "
    sql += " (OBJ.obj_id IN "
    sql += "(SELECT     OBJ.obj_id "
    sql += "FROM          OBJ LEFT OUTER JOIN "
    sql += "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN "
    sql += "OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id "
    sql += "WHERE      (OBJ.obj_class_id = 6) AND (OBJ_PROP_FIELD.propertyname = 'templatepath') AND "
    sql += "(OBJ_PROP_VALUE.[value] = @templatepath)))"
    reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql, New SqlParameter("@filename", If(filename, String.Empty)), New SqlParameter("@templatepath", If(templatepath, String.Empty)))
    If reader.Read Then
      reader.Close()
      Return True
    Else
      reader.Close()
      Return False
    End If
  End Function
  ''' <summary>
  ''' Convenience overload that never adds a watermark.
  ''' </summary>
  Public Sub CreateImage(ByVal sourceImage As String, ByVal targetImage As String, ByVal format As System.Drawing.Imaging.ImageFormat, ByVal width As Integer, ByVal height As Integer, ByVal keepRatio As Boolean)
    CreateImage(sourceImage, targetImage, format, width, height, keepRatio, False)
  End Sub
  ''' <summary>
  ''' Writes nothing when the source file is missing or cannot be loaded, and it does not throw in
  ''' either case. With withWatermark set, it also writes nothing when the source is narrower than
  ''' the requested width.
  ''' </summary>
  Public Sub CreateImage(ByVal sourceImage As String, ByVal targetImage As String, ByVal format As System.Drawing.Imaging.ImageFormat, ByVal width As Integer, ByVal height As Integer, ByVal keepRatio As Boolean, ByVal withWatermark As Boolean)

    If IO.File.Exists(sourceImage) Then
      Dim oldImage As System.Drawing.Image = Nothing
      Dim oldHeight As Integer, oldWidth As Integer
      Dim newImage As System.Drawing.Image
      Dim g As Graphics
      Dim r As Rectangle

      Try
        oldImage = System.Drawing.Image.FromFile(sourceImage)
      Catch
        Try
          If oldImage IsNot Nothing Then oldImage.Dispose()
        Catch ex1 As Exception

        End Try
        Return
      End Try

      If oldImage Is Nothing Then
        Return
      End If

      oldHeight = oldImage.Height
      oldWidth = oldImage.Width

      ' With both bounds 0, the original is re-saved in the target format at its own size.
      If width = 0 And height = 0 Then
        ' no resizing needed
        oldImage.Save(targetImage, format)
        oldImage.Dispose()
        Return
      End If

      If withWatermark AndAlso oldWidth < width Then
        oldImage.Dispose()
        Return
      End If

      ' After this step both bounds are positive, because the both-zero case has already returned.
      If width = 0 Then
        width = 3840
      ElseIf height = 0 Then
        height = 2400
      End If

      ' Only shrinks: for example, a 200x100 source with bounds 400x300 keeps 200x100 and is just
      ' re-encoded.
      If width < oldWidth Or height < oldHeight Then
        If width > 0 And height = 0 Then
          oldHeight = (oldHeight * oldWidth) \ oldImage.Width
          oldWidth = width
        End If
        If height > 0 And width = 0 Then
          oldWidth = (oldWidth * oldHeight) \ oldImage.Height
          oldHeight = height
        End If

        If height > 0 And width > 0 And Not keepRatio Then
          oldWidth = width
          oldHeight = height
        End If

        If height > 0 And width > 0 And keepRatio Then
          'Calculate new width/hight so it fits inside the given width/height
          oldWidth = width
          oldHeight = height
          Dim ratio As Double
          ' The axis that must shrink most sets the ratio. For example, 1000x500 into 400x300
          ' gives 500/300 = 1.67 versus 1000/400 = 2.5, so ratio 2.5 yields 400x200.
          If (oldImage.Height / height) > (oldImage.Width / width) Then
            ratio = oldImage.Height / oldHeight
          Else
            ratio = oldImage.Width / oldWidth
          End If
          oldHeight = Convert.ToInt32(oldImage.Height / ratio)
          oldWidth = Convert.ToInt32(oldImage.Width / ratio)

        End If

      End If


      If oldWidth <= 0 Or oldHeight <= 0 Then
        ' if nothing to copy, just save the picture
        oldImage.Save(targetImage, format)
        oldImage.Dispose()
        Return
      End If

      newImage = New Bitmap(oldWidth, oldHeight)

      g = Graphics.FromImage(newImage)
      g.InterpolationMode = InterpolationMode.HighQualityBicubic
      g.SmoothingMode = SmoothingMode.HighQuality
      g.PixelOffsetMode = PixelOffsetMode.HighQuality
      g.CompositingQuality = CompositingQuality.HighQuality

      ' JPEG has no transparency, so the canvas is filled white; GIF and PNG keep a transparent
      ' background.
      If Not (format Is System.Drawing.Imaging.ImageFormat.Gif Or format Is System.Drawing.Imaging.ImageFormat.Png) Then g.Clear(Color.White)

      r = New Rectangle(0, 0, oldWidth, oldHeight)

      g.DrawImage(oldImage, r)
      If withWatermark AndAlso Not String.IsNullOrEmpty(Properties("WatermarkText").Value) Then
        Try
          ' A config given through SetWatermark or ProcessImageWatermark takes priority; the
          ' setting is read only when none was given.
          If mWatermarkConfig Is Nothing Then mWatermarkConfig = JsonConvert.DeserializeObject(Of WatermarkConfig)(Utility.GetSettingValue("WatermarkConfig"))
          g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
          ' The watermark area is computed from the output size, not the source size.
          Dim rec As Rectangle = mWatermarkConfig.GetRect(oldWidth, oldHeight)

          mWatermarkConfig.Text = Properties("WatermarkText").Value
          Dim sizeF As SizeF = g.MeasureString(mWatermarkConfig.Text, mWatermarkConfig.GetFont())
          Dim textWidth As Integer = UtilGraphic.MeasureDisplayStringWidth(g, mWatermarkConfig.Text, mWatermarkConfig.GetFont())

          Dim textLocation As Point = mWatermarkConfig.GetTextOffset(textWidth, CInt(sizeF.Height))

          ' Debug mode outlines the watermark area in blue and the measured text box in red, for
          ' checking placement.
          If mWatermarkConfig.IsDebug Then

            g.DrawRectangle(mWatermarkConfig.GetPen(Color.FromKnownColor(KnownColor.Blue)), rec)
            g.DrawRectangle(mWatermarkConfig.GetPen(Color.FromKnownColor(KnownColor.Red)), New Rectangle(textLocation.X, textLocation.Y, textWidth, CInt(sizeF.Height)))
          End If

          Dim imgWatermark As System.Drawing.Image = Nothing

          If IO.File.Exists(mWatermarkConfig.ImageSource) Then
            imgWatermark = System.Drawing.Image.FromFile(mWatermarkConfig.ImageSource)
            ' The logo is scaled to the configured width while keeping its aspect ratio. For
            ' example, a 400x100 logo with ImageWidth 200 gives rate 2 and height 50.
            Dim rate As Double = imgWatermark.Width / mWatermarkConfig.ImageWidth
            Dim watermarkHeight As Integer = CInt(imgWatermark.Height / rate)
            g.DrawImage(imgWatermark, rec.Location.X, rec.Location.Y, mWatermarkConfig.ImageWidth, watermarkHeight)
            imgWatermark.Dispose()
          End If

          ' Text is drawn after the logo, so it appears on top of it.
          g.DrawString(mWatermarkConfig.Text, mWatermarkConfig.GetFont(), mWatermarkConfig.GetBrush(), CSng(textLocation.X), CSng(textLocation.Y))

        Catch ex As Exception
          DevLog.Write("Image.ProcessImage", ex.Message)
        End Try
      End If
      ' Only GIF, PNG and JPEG have a save branch, so any other format writes no file.
      If format Is System.Drawing.Imaging.ImageFormat.Gif Then
        ' GIF output is reduced to a palette by the quantizer before saving.
        Dim quantizer As New OctreeQuantizer(255, 8)
        Dim bmpQ As Bitmap
        bmpQ = quantizer.Quantize(newImage)
        bmpQ.Save(targetImage, format)
        bmpQ.Dispose()
      End If

      If format Is System.Drawing.Imaging.ImageFormat.Png Then
        ' PNG output is copied into a 32-bit ARGB bitmap, which keeps the alpha channel, and saved
        ' with the PNG encoder from FindEncoder.
        Dim bmpQ2 As New Bitmap(newImage.Width, newImage.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g2 As Graphics = Graphics.FromImage(bmpQ2)
        g2.DrawImageUnscaledAndClipped(newImage, New Rectangle(Point.Empty, newImage.Size))
        Dim jgpEncoder As System.Drawing.Imaging.ImageCodecInfo = FindEncoder(System.Drawing.Imaging.ImageFormat.Png)
        bmpQ2.Save(targetImage, jgpEncoder, Nothing)
        g2.Dispose()
        bmpQ2.Dispose()

      End If

      If format Is System.Drawing.Imaging.ImageFormat.Jpeg Then
        Dim encoders() As System.Drawing.Imaging.ImageCodecInfo = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders
        Dim params As New System.Drawing.Imaging.EncoderParameters(1)
        ' JPEG is saved at quality 90; save errors are logged with the target path instead of
        ' being thrown.
        params.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, 90L)
        Try
          newImage.Save(targetImage, encoders(1), params)
        Catch ex As Exception
          Dim logid As Integer = DevLog.Write("CreateImage()", targetImage & " : save error " & ex.Message)
          DevLog.Append(logid, ex.StackTrace)
        End Try
      End If
      g.Dispose()
      oldImage.Dispose()
      newImage.Dispose()

    End If
  End Sub


  ''' <summary>
  ''' Matches encoders by FormatID against the format's Guid; returns Nothing when no installed
  ''' encoder matches and throws for a null format.
  ''' </summary>
  Public Shared Function FindEncoder(ByVal format As System.Drawing.Imaging.ImageFormat) As System.Drawing.Imaging.ImageCodecInfo
    If format Is Nothing Then
      Throw New ArgumentNullException("format")
    End If
    Dim codec As System.Drawing.Imaging.ImageCodecInfo
    Dim codecs As System.Drawing.Imaging.ImageCodecInfo() = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
    Dim i As Integer
    For i = 0 To codecs.Length - 1
      codec = codecs(i)
      If codec.FormatID.Equals(format.Guid) Then
        Return codec
      End If
    Next i
    Return Nothing
  End Function

  Public Sub DeleteProperty()
    Dim s As String
    ' If the filename property is language-dependent, two fixed property fields of this object are
    ' deleted. Otherwise, when a language is set, every property value of this object in that
    ' language is deleted. With language code 0, nothing happens.
    If Properties("filename").LangType = LangType.Language Then
      s = "delete from OBJ_PROP_VALUE where (obj_prop_field_id=20 OR obj_prop_field_id=44) AND obj_id=" & Id
      SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, s)
    ElseIf LanguageCode <> 0 Then
      s = "delete from OBJ_PROP_VALUE where obj_id=" & Id & " AND language_id=" & LanguageCode
      SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, s)
    End If
  End Sub

  ''' <summary>
  ''' Sets the config CreateImage uses for watermarking, so the "WatermarkConfig" setting is not
  ''' read.
  ''' </summary>
  Public Sub SetWatermark(config As WatermarkConfig)
    mWatermarkConfig = config
  End Sub

End Class
