' Draws a horizontal tab strip as a one-row table: a narrow spacer cell, one hyperlink cell per
' tab and a closing spacer. Callers fill the parallel TabCaption and TabLinks arrays through
' AddTab and set SelectedTab; OnPreRender then builds the cells, marking the selected index with
' the activetab class.
Imports System.Web.UI
Imports System.Web.UI.WebControls

<ToolboxData("<{0}:TabBar runat=server></{0}:TabBar>")> _
Public Class TabBar	
	Inherits Table

    ' Public member variables for less ViewState
    Public SelectedTab as Integer 
	''' <summary>
	''' TabCaption and TabLinks are parallel arrays; AddTab keeps them the same length.
	''' </summary>
	Public TabCaption() As String
	Public TabLinks() As String
	
	''' <summary>
	''' A negative SelectedTab falls back to the first link; TabLinks must hold at least one entry
	''' and SelectedTab must be below its length.
	''' </summary>
	Public ReadOnly Property ActiveLink() As String
		Get
			If SelectedTab >= 0 Then
				Return TabLinks(SelectedTab)
			Else
				Return TabLinks(0)
			End If
		End Get
	End Property
	
	''' <summary>
	''' Grows both arrays by one slot per call: ReDim Preserve to the old Length gives an upper
	''' bound equal to it, so after three calls each has length 3 and the new caption and url land
	''' at the last index.
	''' </summary>
	Public Sub AddTab(ByVal caption As String, ByVal url As String)
		If TabCaption Is Nothing Then
			ReDim TabCaption(0)
			ReDim TabLinks(0)
		Else
			ReDim Preserve TabCaption(TabCaption.Length)
			ReDim Preserve TabLinks(TabLinks.Length)
		End If
		TabCaption(ubound(TabCaption)) = caption
		TabLinks(ubound(TabLinks)) = url
	End Sub

    ' Removed OnInit because it was redundant
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' The OnLoad logic that was OK to move to OnPreRender was moved to OnPreRender, and redundant logic was removed
        MyBase.OnLoad(e)

    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)

        Me.Width = Unit.Percentage(100)
        Me.CellPadding = 0
        Me.CellSpacing = 0

        ' fixed that a really stupid vb.net compiler created this.cssclass = "tabbar"
        Me.CssClass = "TabBar"

        ' With no tabs added, no row is created.
        If Not TabCaption Is Nothing Then
            Dim firstCell As New TableCell()
            firstCell.CssClass = "emptytab"
            firstCell.Text = "&nbsp;"
            firstCell.Width = Unit.Pixel(15)
            Rows.Add(New TableRow())
            Rows(0).Cells.Add(firstCell)

            Dim i As Integer
            For i = 0 To TabCaption.Length - 1
                Dim newCell As New TableCell()
                Dim hl As New HyperLink()
                ' Both arrays are public, so captions may outnumber links; such a tab renders as a
                ' link with no URL.
                If i < TabLinks.Length Then
                    hl.NavigateUrl = TabLinks(i)
                End If
                hl.Text = TabCaption(i)
                newCell.Controls.Add(hl)
                ' Only the cell whose index equals SelectedTab gets activetab; a negative value
                ' leaves every tab passive.
                If SelectedTab = i Then
                    newCell.CssClass = "activetab"
                Else
                    newCell.CssClass = "passivetab"
                End If
                Rows(0).Cells.Add(newCell)
            Next i

            Dim lastCell As New TableCell()
            lastCell.CssClass = "emptytab"
            lastCell.Text = "&nbsp;"
            Rows(0).Cells.Add(lastCell)
        End If

    End Sub
End Class
