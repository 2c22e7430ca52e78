' Represents an image content object and renders it as HTML img markup. Its values live in a
' PropertiesHistory collection loaded on first use, and its disk locations come from a
' PathInfoHistory created on first use. When the scaleimages setting is non-empty, reading Src
' goes through ProcessedSrc, which calls ProcessImage to write resized copies into a cuimgpath
' folder beside the original. The names of those copies encode the target width, height and output
' extension. CreateImage decodes the source, fits it into the requested box and re-encodes it with
' System.Drawing. Shared helpers look up an existing image row by filename and template path, and
' find an encoder for a format.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data

Public Class ImageHistory
    Inherits Image

    Private mLegend As String
    ''' <summary>
    ''' Zero means the value has not been read yet, so the Width getter falls back to the stored
    ''' Width property. The same convention applies to mHeight.
    ''' </summary>
    Private mWidth As Integer
    Private mHeight As Integer
    ''' <summary>
    ''' An empty string means not yet read, so the Format getter fills this from the stored Format
    ''' property on first use.
    ''' </summary>
    Private mFormat As String = ""
    Private mPathInfo As PathInfoHistory
    Private mObjName As String = ""
    Private mCaption As String = ""
    ''' <summary>
    ''' Filled either by the first read of Properties or by LoadDeleted. Every value getter and
    ''' setter below goes through it.
    ''' </summary>
    Private mProperties As PropertiesHistory

    ''' <summary>
    ''' The base load runs first, so the properties loader receives an object whose base state is
    ''' already filled. It then replaces any cached properties with those of the deleted object.
    ''' </summary>
    Public Overloads Sub LoadDeleted(ByVal objectId As Integer)
        MyBase.LoadDeleted(objectId)
        mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)
    End Sub
    Public Overloads Sub LoadDeleted(ByVal objectId As Integer, ByVal timestampId As Integer)
        MyBase.LoadDeleted(objectId, timestampId)
        mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)
    End Sub

    Public Property ObjName() As String
        Get
            Return mObjName
        End Get
        Set(ByVal Value As String)
            mObjName = Value
        End Set
    End Property

    Public Property Caption() As String
        Get
            ' Re-read from the property on every call, so the field only holds the last value
            ' returned. A null property becomes an empty string before any HTML encoding.
            mCaption = Me.Properties.Item("Caption").Value
            If mCaption Is Nothing Then
                mCaption = ""
            End If
            If HtmlEncode Then
                mCaption = Utility.EncodeToHtml(mCaption)
            End If
            Return mCaption
        End Get
        Set(ByVal Value As String)
            Me.Properties.Item("Caption").Value = Value
            mCaption = Value
        End Set
    End Property

    Public Property PathInfo() As PathInfoHistory
        Get
            ' Created on first access with this image as its owner. Every path, source and edit
            ' link below goes through it.
            If mPathInfo Is Nothing Then mPathInfo = New PathInfoHistory(Me)
            Return mPathInfo
        End Get
        Set(ByVal Value As PathInfoHistory)
            mPathInfo = Value
        End Set
    End Property


    Public ReadOnly Property Tag() As String
        Get
            Dim val As String = ""
            Dim id As String = ""
            ' In edit mode, an edit link with the tool icon is placed before the image, and the
            ' img gets an id equal to ObjName.
            If EditMode Then
                id = " id=""" & ObjName & """"
                val = "<a href=""" & PathInfo.EditPath & """ target=""edit"" ><img src=""" & Web.TemplateServer & "/contentupdate/tool/img/cu.gif"" border=""0"" /></a>"
            End If
            ' The legend is always HTML-encoded for the alt attribute, whatever the HtmlEncode
            ' flag says. With no file name the result is an empty string, even in edit mode,
            ' because the edit link is discarded too.
            If Not (FileName = "") Then
                val = val & "<img src=""" & Src & """ alt=""" & System.Net.WebUtility.HtmlEncode(Properties.Item("Legend").Value) & """  border=""0"" " & id & " />"
            Else
                val = ""
            End If
            Return val
        End Get
    End Property

    Public ReadOnly Property AlternativeTag() As String
        Get
            Dim val As String = ""
            Dim id As String = ""
            If EditMode Then
                id = " id=""" & ObjName & """"
                val = "<a href=""" & PathInfo.EditPath & """ target=""edit"" ><img src=""" & Web.TemplateServer & "/contentupdate/tool/img/cu.gif"" border=""0"" /></a>"
            End If
            ' Same markup as Tag, but keyed on AlternativeFileName and pointing at AlternativeSrc.
            If Not (AlternativeFileName = "") Then
                val = val & "<img src=""" & AlternativeSrc & """ alt=""" & System.Net.WebUtility.HtmlEncode(Properties.Item("Legend").Value) & """  border=""0"" " & id & " />"
            Else
                val = ""
            End If
            Return val
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return Me.PathInfo.Path
        End Get
    End Property

    Public Property Width() As Integer
        Get
            ' A cached zero triggers a re-read each time. For example, a stored Width of "200" is
            ' converted to 200 and kept, while an empty property leaves 0 and is checked again on
            ' the next read.
            If mWidth = 0 Then
                If Not (Me.Properties.Item("Width").Value = "") Then
                    mWidth = Me.Properties.Item("Width").Value
                End If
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
                If Not (Me.Properties.Item("Height").Value = "") Then
                    mHeight = Me.Properties.Item("Height").Value
                End If
            End If
            Return mHeight
        End Get
        Set(ByVal Value As Integer)
            mHeight = Value
        End Set
    End Property

    Public Property Format() As String
        Get
            ' Once a non-empty format is cached, later changes to the stored Format property are
            ' not seen through this getter.
            If mFormat = "" Then
                If Not (Me.Properties.Item("Format").Value = "") Then
                    mFormat = Me.Properties.Item("Format").Value
                End If
            End If
            Return mFormat
        End Get
        Set(ByVal Value As String)
            mFormat = Value
        End Set
    End Property

    Public ReadOnly Property Src() As String
        Get
            ' Any non-empty scaleimages setting switches to the resized copy, and this can create
            ' files on disk during the read.
            If Not (Utility.GetSettingValue("scaleimages") = "") Then
                Return ProcessedSrc
            Else
                Return PathInfo.Source
            End If
        End Get
    End Property

    Public ReadOnly Property AlternativeSrc() As String
        Get
            ' Swaps the main file name inside the source URL for the alternative name. When
            ' scaling is on, that name may carry a cuimgpath/ prefix.
            Return PathInfo.Source.Replace(FileName, AlternativeFileName)
        End Get
    End Property

    Public Property Legend() As String
        Get
            ' Unlike Caption, a null legend is not replaced with an empty string before encoding.
            mLegend = Me.Properties.Item("Legend").Value
            If HtmlEncode Then
                mLegend = Utility.EncodeToHtml(mLegend)
            End If
            Return mLegend
        End Get
        Set(ByVal Value As String)
            mLegend = Value
            Me.Properties.Item("Legend").Value = mLegend
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return Me.Properties.Item("Filename").Value
        End Get
        Set(ByVal Value As String)
            Me.Properties.Item("filename").Value = Value
        End Set
    End Property

    Public Property AlternativeFileName() As String
        Get
            ' With scaling on, the name is derived from the L-width and L-height values, and gets
            ' a cuimgpath/ prefix in preview. Otherwise the stored L-filename is returned
            ' unchanged.
            If (Utility.GetSettingValue("scaleimages") <> "") Then
                Dim path As String = ""
                If Preview Then
                    path = "cuimgpath/"
                End If
                Return path & AlternativeProcessedFileName
            Else
                Return Me.Properties.Item("L-filename").Value
            End If
        End Get

        Set(ByVal Value As String)
            Me.Properties.Item("L-filename").Value = Value
        End Set
    End Property

    Public ReadOnly Property AlternativeVersion() As Boolean
        Get
            ' An alternative copy is wanted when either L dimension is set, or when uploadonly
            ' equals "2".
            If (Me.Properties.Item("L-height").Value <> "") Or (Me.Properties.Item("L-width").Value <> "") Or (Me.Properties.Item("uploadonly").Value = "2") Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public WriteOnly Property PreviewFileName() As String
        Set(ByVal Value As String)
            ' Writes through to PathInfo, so it changes the file name used for later source and
            ' path lookups.
            PathInfo.FileName = Value
        End Set
    End Property

    Public ReadOnly Property ProcessedFileExtension() As String
        Get
            ' The comparison ignores case. Any other format, including an empty one, produces a
            ' JPEG extension.
            If Format.ToUpper = "GIF" Then
                Return ".gif"
            ElseIf Format.ToUpper = "PNG" Then
                Return ".png"
            Else
                Return ".jpg"
            End If
        End Get
    End Property

    Public ReadOnly Property ProcessedFileName() As String
        Get
            Dim processfile As String = ""
            If Not FileName Is Nothing AndAlso Not FileName.Equals("") Then
                ' Strips the extension and appends the size and the output extension. For example,
                ' "photo.png" with Width 300, Height 200 and an empty Format becomes
                ' "photo300x200.jpg".
                processfile = If(IO.Path.GetExtension(FileName) = "", FileName, FileName.Replace(IO.Path.GetExtension(FileName), ""))
                processfile = processfile & Width & "x" & Height & ProcessedFileExtension
            End If
            Return processfile
        End Get
    End Property

    Public ReadOnly Property ProcessedPath() As String
        Get
            Dim processPath As String = ""
            If Not FileName Is Nothing AndAlso Not FileName.Equals("") Then
                ' Puts the processed name under cuimgpath/ in place of the file name inside the
                ' original's local path. Returns an empty string when there is no file name.
                processPath = PathInfo.LocalPath.Replace(FileName, "cuimgpath/" & ProcessedFileName)
            End If
            Return processPath
        End Get
    End Property


    Public ReadOnly Property ProcessedSrc() As String
        Get
            Dim path As String = ""
            ' Runs without forcing, so the file is only written when the resized copy is missing.
            ProcessImage()
            If Preview Then path = "cuimgpath/"
            ' In preview, the cuimgpath/ prefix is added to the replacement name.
            Return PathInfo.Source.Replace(PathInfo.FileName, path & ProcessedFileName)
        End Get
    End Property


    Public ReadOnly Property AlternativeProcessedFileName() As String
        Get
            ' Empty or blank L dimensions become "0". For example, "photo.jpg" with l-width "800"
            ' and an empty l-height gives "photo800x0.jpg".
            Dim Fn As String = If(IO.Path.GetExtension(FileName) = "", FileName, FileName.Replace(IO.Path.GetExtension(FileName), ""))
            Dim w As String = Properties.Item("l-width").Value
            If w IsNot Nothing AndAlso w.Trim() = "" Then w = "0"
            Dim h As String = Properties.Item("l-height").Value
            If h IsNot Nothing AndAlso h.Trim() = "" Then h = "0"
            Fn = Fn & w & "x" & h & ProcessedFileExtension
            Return Fn
        End Get
    End Property

    Public ReadOnly Property AlternativeProcessedPath() As String
        Get
            ' The alternative copy sits in the same cuimgpath folder as the main resized copy.
            Dim path As String = PathInfo.LocalPath.Replace(FileName, "cuimgpath/" & AlternativeProcessedFileName)
            Return path
        End Get
    End Property

    Public Overloads Sub ProcessImage()
        ' Does not force, so existing resized files are kept.
        ProcessImage(False)
    End Sub

    Public Overloads Function ProcessImage(ByVal processFilename As String, ByVal width As Integer, ByVal height As Integer) As String
        ' The output encoding follows this image's own Format, not the extension of
        ' processFilename.
        Dim format As System.Drawing.Imaging.ImageFormat = Drawing.Imaging.ImageFormat.Jpeg
        If ProcessedFileExtension = ".gif" Then
            format = Drawing.Imaging.ImageFormat.Gif
        ElseIf ProcessedFileExtension = ".png" Then
            format = Drawing.Imaging.ImageFormat.Png
        End If

        Dim path As String = String.Empty

        If Not processFilename Is Nothing AndAlso Not processFilename.Equals("") Then
            ' For example, "logo.gif" at 120 by 60 with Format PNG becomes "logo120x60.png".
            Dim processfile As String = If(IO.Path.GetExtension(processFilename) = "", processFilename, processFilename.Replace(IO.Path.GetExtension(processFilename), ""))
            processfile = processfile & width & "x" & height & ProcessedFileExtension

            Dim localPath As String = String.Empty

            If String.IsNullOrEmpty(FileName) Then
                localPath = PathInfo.LocalPath
            Else
                ' The file name is removed from the local path, which leaves the folder of the
                ' current image. Both source and target are resolved against that folder.
                localPath = PathInfo.LocalPath.Replace(FileName, "")
            End If

            Dim targetPath As String = localPath & "cuimgpath/" & processfile
            Dim sourcePath As String = localPath & processFilename
            ' When the source file is absent, nothing is written and the empty string is returned.
            If System.IO.File.Exists(sourcePath) Then
                If Not (System.IO.Directory.Exists(localPath & generatedImagePath)) Then
                    System.IO.Directory.CreateDirectory(localPath & generatedImagePath)
                End If
                CreateImage(sourcePath, targetPath, format, width, height, True)
                ' The returned value is a URL built from the absolute template path, not a local
                ' disk path.
                path = PathInfo.AbsoluteTemplatePath & "cuimgpath/" & processfile
            End If
        End If
        Return path
    End Function

    Public Overloads Sub ProcessImage(ByVal forceProcess As Boolean)
        Dim format As System.Drawing.Imaging.ImageFormat = Drawing.Imaging.ImageFormat.Jpeg
        If ProcessedFileExtension = ".gif" Then
            format = Drawing.Imaging.ImageFormat.Gif
        ElseIf ProcessedFileExtension = ".png" Then
            format = Drawing.Imaging.ImageFormat.Png
        End If

        ' The main copy is regenerated only when forced or when its file does not exist yet.
        If forceProcess OrElse Not System.IO.File.Exists(ProcessedPath) Then
            If Not (System.IO.Directory.Exists(PathInfo.LocalPath.Replace(FileName, generatedImagePath))) Then
                System.IO.Directory.CreateDirectory(PathInfo.LocalPath.Replace(FileName, generatedImagePath))
            End If
            ' Reads from the original file at PathInfo.LocalPath, sized by the Width and Height
            ' properties.
            CreateImage(Me.PathInfo.LocalPath, ProcessedPath, format, Me.Width, Me.Height, True)
        End If
        If AlternativeVersion Then
            If forceProcess OrElse Not System.IO.File.Exists(AlternativeProcessedPath) Then
                Dim AHeight, AWidth As Integer
                ' An empty L dimension leaves 0, which CreateImage treats as unbounded on that
                ' axis.
                If Me.Properties.Item("L-height").Value <> "" Then AHeight = Me.Properties.Item("L-height").Value
                If Me.Properties.Item("L-width").Value <> "" Then AWidth = Me.Properties.Item("L-width").Value

                CreateImage(Me.PathInfo.LocalPath, AlternativeProcessedPath, format, AWidth, AHeight, True)
            End If
        End If
    End Sub

    Public Shared Function Exists(ByVal filename As String, ByVal templatepath As String) As Boolean
        Dim myReader As SqlDataReader
        Dim sql As String = ""
        Dim mySqlParams(1) As SqlParameter
        ' Null arguments become empty strings, so the parameters always carry a value.
        mySqlParams(0) = New SqlParameter("@filename", If(filename, ""))
        mySqlParams(1) = New SqlParameter("@templatepath", If(templatepath, ""))
        ' Matches class 6 objects whose Filename property equals @filename, and whose obj_id also
        ' has a templatepath property equal to @templatepath.
        sql = "SELECT OBJ.obj_id "
        sql = sql & "FROM OBJ LEFT OUTER JOIN "
        sql = sql & "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN "
        sql = sql & "OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id "
        sql = sql & "WHERE     (OBJ.obj_class_id = 6) AND (OBJ_PROP_FIELD.propertyname = 'Filename') AND (OBJ_PROP_VALUE.[value] = @filename) AND "
        sql = sql & " (OBJ.obj_id IN "
        sql = sql & "(SELECT     OBJ.obj_id "
        sql = sql & "FROM          OBJ LEFT OUTER JOIN "
        sql = sql & "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN "
        sql = sql & "OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id "
        sql = sql & "WHERE      (OBJ.obj_class_id = 6) AND (OBJ_PROP_FIELD.propertyname = 'templatepath') AND "
        sql = sql & "(OBJ_PROP_VALUE.[value] = @templatepath)))"
        myReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql, mySqlParams)
        ' A single row is enough to return True. The reader is closed on both branches.
        If myReader.Read() Then
            myReader.Close()
            Return True
        Else
            myReader.Close()
            Return False
        End If
    End Function

    Public Sub CreateImage(ByVal sourceImage As String, ByVal targetImage As String, ByVal format As System.Drawing.Imaging.ImageFormat, ByVal width As Integer, ByVal height As Integer, ByVal keepRatio As Boolean)
        ' A missing source file, or one that cannot be decoded, makes the method return without
        ' writing anything.
        If (System.IO.File.Exists(sourceImage)) Then
            Dim img As Drawing.Image = Nothing
            Dim hh, ww As Integer
            Dim convImg As Drawing.Image
            Dim graph As Drawing.Graphics
            Dim rectCopy As Drawing.Rectangle
            Try
                img = Drawing.Image.FromFile(sourceImage)
            Catch ex As Exception
                Try
                    If Not (img Is Nothing) Then
                        img.Dispose()
                    End If
                Catch e As Exception

                End Try
                Exit Sub
            End Try 'broken image
            If (img Is Nothing) Then Exit Sub
            hh = img.Height
            ww = img.Width
            ' When both sizes are 0, the original is re-saved in the target format with no
            ' scaling.
            If width = 0 And height = 0 Then
                img.Save(targetImage, format)
                img.Dispose()
                Exit Sub
            Else
                ' A zero dimension is replaced by a large bound, so only the other side constrains
                ' the size.
                If width = 0 Then
                    width = 3840
                ElseIf height = 0 Then
                    height = 2400
                End If
                ' The size changes only when the source is larger than the box on some side.
                ' Smaller images keep their original size and are never enlarged.
                If ((width < ww) Or (height < hh)) Then
                    If (width > 0 And height = 0) Then
                        hh = hh * ww \ img.Width
                        ww = width
                    End If
                    If (height > 0 And width = 0) Then
                        ww = ww * hh \ img.Height
                        hh = height
                    End If
                    If (height > 0 And width > 0 And keepRatio = False) Then
                        ww = width
                        hh = height
                    End If
                    If (height > 0 And width > 0 And keepRatio = True) Then
                        Dim convProportions As Double
                        ww = width
                        hh = height
                        ' Scales by the axis that overflows most. For example, a 1000x500 source
                        ' into 200 by 0 becomes a 200x2400 box; the ratios are 500/2400 and
                        ' 1000/200, so the scale factor is 5 and the result is 200x100.
                        If (img.Height / height > img.Width / width) Then
                            convProportions = img.Height / hh
                        Else
                            convProportions = img.Width / ww
                        End If
                        hh = Convert.ToInt32(img.Height / convProportions)
                        ww = Convert.ToInt32(img.Width / convProportions)
                    End If
                End If
            End If
            ' A degenerate size falls back to saving the unscaled image.
            If ww <= 0 Or hh <= 0 Then
                img.Save(targetImage, format)
                img.Dispose()
                Exit Sub
            End If
            convImg = New System.Drawing.Bitmap(ww, hh)
            graph = Drawing.Graphics.FromImage(convImg)
            graph.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            graph.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
            graph.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
            graph.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
            ' Only JPEG output gets a white background, so GIF and PNG output keep transparency.
            If format IsNot Drawing.Imaging.ImageFormat.Gif AndAlso format IsNot Drawing.Imaging.ImageFormat.Png Then
                graph.Clear(Drawing.Color.White)
            End If
            rectCopy = New System.Drawing.Rectangle(0, 0, ww, hh)
            graph.DrawImage(img, rectCopy)
            ' GIF output is reduced to a palette through OctreeQuantizer before it is saved.
            If format Is Drawing.Imaging.ImageFormat.Gif Then
                Dim oQuantizer As New ImageManipulation.OctreeQuantizer(255, 8)
                Dim oQuantizedImage As Drawing.Bitmap = oQuantizer.Quantize(convImg)
                oQuantizedImage.Save(targetImage, format)
                oQuantizedImage.Dispose()
            End If
            ' PNG output is copied into a 32-bit ARGB bitmap and saved with the encoder returned
            ' by FindEncoder.
            If format Is Drawing.Imaging.ImageFormat.Png Then
                Dim oQuantizer As New Drawing.Bitmap(convImg.Width, convImg.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
                Dim graphics As Drawing.Graphics = Drawing.Graphics.FromImage(oQuantizer)
                graphics.DrawImageUnscaledAndClipped(convImg, New Drawing.Rectangle(System.Drawing.Point.Empty, convImg.Size))
                Dim pngEncoder As Drawing.Imaging.ImageCodecInfo = FindEncoder(Drawing.Imaging.ImageFormat.Png)
                oQuantizer.Save(targetImage, pngEncoder, Nothing)
                graphics.Dispose()
                oQuantizer.Dispose()
            End If

            ' JPEG output is saved at quality 90.
            If format Is Drawing.Imaging.ImageFormat.Jpeg Then
                Dim myEncoders As Drawing.Imaging.ImageCodecInfo() = Drawing.Imaging.ImageCodecInfo.GetImageEncoders
                Dim myEncoderParameters As New Drawing.Imaging.EncoderParameters(1)
                myEncoderParameters.Param(0) = New Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, 90L)
                convImg.Save(targetImage, myEncoders(1), myEncoderParameters)
            End If
            ' These are disposed only on the normal path. The early exits above dispose just the
            ' source image.
            graph.Dispose()
            img.Dispose()
            convImg.Dispose()
        End If
    End Sub

    Public Shared Function FindEncoder(ByVal format As System.Drawing.Imaging.ImageFormat) As System.Drawing.Imaging.ImageCodecInfo
        If format Is Nothing Then
            Throw New ArgumentNullException("format")
        End If
        Dim info() As Drawing.Imaging.ImageCodecInfo = Drawing.Imaging.ImageCodecInfo.GetImageEncoders
        ' Matches on the format GUID. Returns Nothing when no installed encoder matches.
        For Each enc As Drawing.Imaging.ImageCodecInfo In info
            If enc.FormatID.Equals(format.Guid) Then
                Return enc
            End If
        Next
        Return Nothing
    End Function

    Public Sub DeleteProperty()
        If Properties.Item("filename").LangType = 0 Then
            'only filename
            Dim sql As String = "delete from OBJ_PROP_VALUE where (obj_prop_field_id=20 OR obj_prop_field_id=44) AND obj_id=" & Id
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql)
        Else
            'filename + linguistic
            If Not LanguageCode = 0 Then
                ' For a language-dependent filename, every value of this object in the current
                ' language is deleted. Nothing is deleted when LanguageCode is 0.
                Dim sql As String = "delete from OBJ_PROP_VALUE where obj_id=" & Id & " AND language_id=" & LanguageCode
                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql)
            End If
        End If
    End Sub


    Public ReadOnly Property Properties() As PropertiesHistory
        Get
            ' Loaded on first access unless LoadDeleted has already filled it.
            If mProperties Is Nothing Then
                mProperties = UtilHistory.LoadProperties(Me)
            End If
            Return mProperties
        End Get
    End Property
End Class
