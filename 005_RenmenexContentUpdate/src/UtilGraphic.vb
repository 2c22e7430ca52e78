' Static helpers that build fonts, and brushes from HTML color strings, and that measure the drawn
' width of text.
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public NotInheritable Class UtilGraphic

    ''' <summary>
    ''' size is in pixels, not points.
    ''' </summary>
    Public Shared Function GetFont(family As String, size As Single) As Font
        Return New Font(family, size, GraphicsUnit.Pixel)
    End Function

    Public Shared Function GetSolidBrush(htmlColor As String) As Brush
        Dim brushColor As Color = ColorTranslator.FromHtml(htmlColor)
        Return New SolidBrush(brushColor)
    End Function

    ''' <summary>
    ''' alpha replaces the color's own alpha, and Color.FromArgb accepts only 0 to 255.
    ''' </summary>
    Public Shared Function GetSolidBrush(alpha As Integer, htmlColor As String) As Brush
        Dim brushColor As Color = Color.FromArgb(alpha, ColorTranslator.FromHtml(htmlColor))
        Return New SolidBrush(brushColor)
    End Function

    Public Shared Function MeasureDisplayStringWidth(graphics As Graphics, text As String, font As Font) As Integer
        Dim stringFormat As New StringFormat()
        Dim rect As New RectangleF(0, 0, 1000, 1000)
        Dim ranges As [CharacterRange]() = New [CharacterRange](0) {}
        ' Only the first 16 characters are measured, laid out in a 1000 by 1000 box. The result is
        ' the right edge of their bounds plus 1, rounded by CInt: 42.3 gives 43.3, which becomes
        ' 43.
        ranges(0) = New [CharacterRange](0, Math.Min(16, text.Length))
        Dim regions As Region() = New [Region](ranges.Length) {}
        stringFormat.SetMeasurableCharacterRanges(ranges)
        regions = graphics.MeasureCharacterRanges(text, font, rect, stringFormat)
        rect = regions(0).GetBounds(graphics)
        stringFormat.Dispose()
        For Each r As Region In regions
            r.Dispose()
        Next
        Return CInt(rect.Right + 1.0F)
    End Function

End Class
