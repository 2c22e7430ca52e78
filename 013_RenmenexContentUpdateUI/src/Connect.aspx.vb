Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing
Imports System.Drawing.Imaging

Partial Public Class Connect
    Inherits System.Web.UI.Page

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


    ''' <summary>
    ''' Reads the start and end points. Convert.ToInt32 turns a missing value into 0 and throws on
    ''' non-numeric text.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.ContentType = "image/png"
        Dim sX As Integer = Convert.ToInt32(Request.QueryString("sX"))
        Dim sY As Integer = Convert.ToInt32(Request.QueryString("sY"))
        Dim eX As Integer = Convert.ToInt32(Request.QueryString("eX"))
        Dim eY As Integer = Convert.ToInt32(Request.QueryString("eY"))

        CreateConnector(sX, eX, sY, eY)

    End Sub


    ''' <summary>
    ''' Draws an elbow-shaped connector line into a bitmap that just covers the box between the two
    ''' points. The bitmap is sent as a PNG whose white background is transparent.
    ''' </summary>
    Private Sub CreateConnector(ByVal sX As Integer, ByVal eX As Integer, ByVal sY As Integer, ByVal eY As Integer)
        Dim ms As New System.IO.MemoryStream()
        Dim bgColor As Drawing.Color = Color.White
        Dim fgColor As Drawing.Color = Color.Black

        ' calculate the witdh of the source and the target
        Dim w As Integer = Math.Max(sX - eX, eX - sX)
        ' calculate the height of the source and the target
        Dim h As Integer = Math.Max(sY - eY, eY - sY)

        ' Clamps each size to at least 1, because a Bitmap cannot have zero width or height, for
        ' example when both points share the same X.
        If w < 2 Then
            w = 1
        End If
        If h < 2 Then
            h = 1
        End If

        Dim bm As New Bitmap(w, h)
        Dim gr As Graphics = Graphics.FromImage(bm)

        gr.FillRectangle(New SolidBrush(bgColor), 0, 0, w, h)
        Dim p1 As New Pen(fgColor, 1)
        ' Moves w and h to the last pixel index so lines drawn to w or h stay inside the bitmap.
        w -= 1
        h -= 1

        ' When the end is below the start, a horizontal bar runs across the middle row with
        ' vertical stubs at opposite corners. Example: start (0,0), end (40,20) gives w=39 and
        ' h=19, then lines (0,9)-(39,9), (0,0)-(0,9) and (39,9)-(39,19).
        If (eY > sY) Then
            gr.DrawLine(p1, 0, h \ 2, w, h \ 2)
            If (eX > sX) Then
                gr.DrawLine(p1, 0, 0, 0, h \ 2)
                gr.DrawLine(p1, w, h \ 2, w, h)
            Else
                gr.DrawLine(p1, w, 0, w, h \ 2)
                gr.DrawLine(p1, 0, h \ 2, 0, h)
            End If
        Else
            ' Otherwise a vertical bar runs down the middle column, with horizontal stubs at the
            ' top and bottom on opposite sides.
            gr.DrawLine(p1, w \ 2, 0, w \ 2, h)
            If eX > sX Then
                gr.DrawLine(p1, w \ 2, 0, w, 0)
                gr.DrawLine(p1, 0, h, w \ 2, h)
            Else
                gr.DrawLine(p1, 0, 0, w \ 2, 0)
                gr.DrawLine(p1, w \ 2, h, w, h)
            End If
        End If

        ' Saving as GIF and reading it back gives an 8-bit indexed image, which the palette and
        ' byte-per-pixel copy below depend on.
        bm.Save(ms, Imaging.ImageFormat.Gif)

        'now convert the true color bitmap into a
        'transparent bitmap

        Dim oBitmap As Bitmap = New Bitmap(ms)
        Dim tmpBitmap As Bitmap = New Bitmap(oBitmap.Width, oBitmap.Height, PixelFormat.Format8bppIndexed)
        Dim oPalette As ColorPalette = tmpBitmap.Palette
        Dim i As Integer = 0
        ' White entries get alpha 0 and all others stay opaque. The counter i keeps each entry at
        ' the same index, so copied pixel bytes still point to the same colours.
        For Each paletteColor As Color In oBitmap.Palette.Entries
            If paletteColor.ToArgb = Color.White.ToArgb Then
                oPalette.Entries(i) = Color.FromArgb(0, paletteColor)
            Else
                oPalette.Entries(i) = Color.FromArgb(&HFF, paletteColor)
            End If

            i = i + 1
        Next
        tmpBitmap.Palette = oPalette

        ' Lock the Bitmaps into memory
        Dim tmpData As BitmapData = oBitmap.LockBits(New System.Drawing.Rectangle(0, 0, oBitmap.Width, oBitmap.Height), _
            ImageLockMode.ReadOnly, oBitmap.PixelFormat)
        Dim imageData As BitmapData = tmpBitmap.LockBits(New System.Drawing.Rectangle(0, 0, tmpBitmap.Width, tmpBitmap.Height), _
            ImageLockMode.WriteOnly, tmpBitmap.PixelFormat)

        ' Copies one palette-index byte per pixel. Each row starts at Stride times y because rows
        ' may be padded past the image width.
        For y As Integer = 0 To oBitmap.Height - 1
            For x As Integer = 0 To oBitmap.Width - 1


                System.Runtime.InteropServices.Marshal.WriteByte(imageData.Scan0, imageData.Stride * y + x, System.Runtime.InteropServices.Marshal.ReadByte(tmpData.Scan0, tmpData.Stride * y + x))

            Next
        Next

        ' Unlock the bitmaps
        oBitmap.UnlockBits(tmpData)
        tmpBitmap.UnlockBits(imageData)
        oBitmap.Dispose()
        ' Empties the stream so it can be reused for the PNG output, which keeps the palette
        ' transparency.
        ms.SetLength(0)
        oBitmap = tmpBitmap
        oBitmap.Save(ms, Imaging.ImageFormat.Png)

        ms.WriteTo(Response.OutputStream)

        oBitmap.Dispose()
        gr.Dispose()
        bm.Dispose()
    End Sub

End Class
