Imports System.Drawing
Imports ImageManipulation.Api

Public Class WatermarkConfig
    Private Const TEXT_WIDTH_ADJUST As Integer = 0
    ''' <summary>
    ''' Holds the box from the latest GetRect call; until GetRect runs it is the default empty
    ''' rectangle at 0,0, so offsets come out relative to the image origin.
    ''' </summary>
    Private wholeRect As Rectangle
    Public IsDebug As Boolean
    Public Property Text As String
    Public Property X As Integer
    Public Property Y As Integer
    ''' <summary>
    ''' Top and Left choose the anchoring corner: True puts that edge Margin from the image's top or
    ''' left, False Margin from the bottom or right.
    ''' </summary>
    Public Property Top As Boolean
    Public Property Left As Boolean
    Public Property Width As Integer
    Public Property Height As Integer
    Public Property Padding As Integer
    Public Property Margin As Integer
    Public Property TextAlign As String
    Public Property TextAlignVertical As String
    Public Property ImageSource As String
    Public Property ImageWidth As Integer
    Public Property TextLeftAdjust As Integer
    Public Property ImageAlign As Integer
    Public Property ImageAlignVertical As Integer
    Public Property DropShadow As Integer
    Public Property TextOpacity As Integer
    Public Property ImageOpacity As Integer
    Public Property FontSize As Single
    Public Property FontFamily As String
    Public Property FontWeight As Integer
    Public Property FontColor As String
    Public Property DropShadowValue As Integer

    Public Function GetBrush() As Brush
        Return UtilGraphic.GetSolidBrush(Me.TextOpacity, Me.FontColor)
    End Function

    Public Function GetFont() As Font
        Return UtilGraphic.GetFont(FontFamily, FontSize)
    End Function

    ''' <summary>
    ''' Also writes X and Y and stores the rectangle that GetTextOffset reads, so call this first.
    ''' For example, imgW 800, Width 200, Margin 10 and Left False give X = 590.
    ''' </summary>
    Public Function GetRect(ByVal imgW As Integer, ByVal imgH As Integer) As Rectangle
        If Me.Top Then
            Y = Margin
        Else
            ' For example, imgH 600, Height 50 and Margin 10 give Y = 540; nothing clamps this, so
            ' a box taller than the image yields a negative Y.
            Y = imgH - Height - Margin
        End If
        If Me.Left Then
            X = Margin
        Else
            X = imgW - Width - Margin
        End If
        wholeRect = New Rectangle(X, Y, Width, Height)
        Return wholeRect
    End Function

    ''' <summary>
    ''' Returns the top-left point for drawing text of the measured size inside the stored box,
    ''' aligning each axis separately.
    ''' </summary>
    Public Function GetTextOffset(ByVal textW As Integer, ByVal textH As Integer) As Point
        textW = textW - TEXT_WIDTH_ADJUST

        Dim p As Point
        ' Centred by default. The alignment strings must match exactly in case, and any other
        ' value stays centred. CInt rounds halves to even, so 12.5 becomes 12.
        Dim offsetX As Integer = CInt(wholeRect.X + (wholeRect.Width - textW) / 2)
        If Me.TextAlign = "left" Then
            ' Left alignment ignores the text width and shifts by TextLeftAdjust; the other
            ' horizontal cases do not apply that adjustment.
            offsetX = wholeRect.X + Me.TextLeftAdjust
        ElseIf Me.TextAlign = "right" Then
            ' With box X 590, Width 200 and textW 120 this gives 670, so the text's right edge
            ' meets the box's right edge.
            offsetX = wholeRect.X + wholeRect.Width - textW
        End If

        ' With box Y 540, Height 50 and textH 20, the centred Y is 555.
        Dim offsetY As Integer = CInt(wholeRect.Y + (wholeRect.Height - textH) / 2)
        If Me.TextAlignVertical = "top" Then
            offsetY = wholeRect.Y
        ElseIf Me.TextAlignVertical = "bottom" Then
            offsetY = wholeRect.Y + wholeRect.Height - textH
        End If

        p = New Point(offsetX, offsetY)
        Return p
    End Function

    Public Function GetPen(ByVal c As Color) As Pen
        ' A new Pen is created on every call, and the caller owns it.
        Return New Pen(c)
    End Function


End Class
