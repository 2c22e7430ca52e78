Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.ComponentModel
Imports System.ComponentModel.Design

<DefaultProperty("Text"), ToolboxData("<{0}:ExGridView runat=server></{0}:ExGridView>")> _
Public Class ExGridView
    Inherits GridView

    ''' <summary>
    ''' ViewState key for ShowFilterColumn.
    ''' </summary>
    Private SHOW_FILTER_COLUMN As String = "ShowFilterColumn"

    <Bindable(True), Category("Appearance"), DefaultValue(""), Localizable(True)> _
    Public Property FilterIDText() As String
        Get
            ' Falls back to filter_ when nothing is stored, giving text box ids such as
            ' filter_Name.
            Dim s As String = CStr(ViewState("FilterIDText"))
            If s Is Nothing Then
                Return "filter_"
            Else
                Return s
            End If
        End Get

        Set(ByVal Value As String)
            ViewState("FilterIDText") = Value
        End Set
    End Property


    <Bindable(True), Category("Appearance"), DefaultValue(True), Localizable(True)> _
    Public Property ShowFilterColumn() As Boolean
        Get
            ' An absent value is stored as False, so filtering is off until it is set.
            If ViewState(SHOW_FILTER_COLUMN) Is Nothing Then
                ViewState(SHOW_FILTER_COLUMN) = False
            End If
            Return CBool(ViewState(SHOW_FILTER_COLUMN))
        End Get
        Set(ByVal Value As Boolean)
            ViewState(SHOW_FILTER_COLUMN) = Value
        End Set
    End Property



    ''' <summary>
    ''' With filtering on, each header cell gets a line break and a full-width TextBox below its
    ''' header, aligned to the bottom. The box's id is FilterIDText plus the header link's text, so
    ''' a sortable Name column gets filter_Name.
    ''' </summary>
    Protected Overrides Sub InitializeRow(ByVal row As GridViewRow, ByVal fields() As DataControlField)
        MyBase.InitializeRow(row, fields)
        If ShowFilterColumn Then
            If row.RowType = DataControlRowType.Header Then
                For Each tcell As TableCell In row.Cells
                    ' Cells whose first control is not a LinkButton, such as non-sortable headers,
                    ' throw in the cast and are skipped by the empty Catch, though their alignment
                    ' is already set.
                    Try
                        tcell.Style("vertical-align") = "bottom"
                        Dim txt As New TextBox
                        txt.ID = FilterIDText & CType(tcell.Controls(0), LinkButton).Text
                        txt.Style.Add("width", "100%")
                        tcell.Controls.Add(New LiteralControl("<br />"))
                        tcell.Controls.Add(txt)

                    Catch
                    End Try
                Next
            End If

        End If

    End Sub

End Class
