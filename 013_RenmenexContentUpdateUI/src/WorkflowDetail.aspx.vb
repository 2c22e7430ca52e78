' Shows the stored details of one workflow run. Page_Load reads the language id and record id from
' the query string and creates the labelling object that every caption lookup needs. On the first
' load only, it fetches the record through a stored procedure and fills the value labels and text
' areas. Captions are set again on every request. The debug fields are filled and shown only for
' administrators.
Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports Renmenex.Labelling

Public Class WorkflowDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' A new instance is created in each Page_Load before SetLabelling runs, so its lookups use the
    ''' lang_id of the current request.
    ''' </summary>
    Private CULabelling As Renmenex.Labelling.Labelling

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim labelling_id As Integer = 0

        ' A missing or non-numeric lang_id leaves labelling_id at 0, and that 0 goes to the
        ' Labelling constructor unchanged.
        Integer.TryParse(Request.QueryString("lang_id"), labelling_id)
        CULabelling = New Renmenex.Labelling.Labelling(labelling_id)

        ' On postback LoadData is not called again, so the record is read from the database only
        ' on the first request.
        If Not Page.IsPostBack Then

            Dim workflowInfo_id As Integer = 0

            ' A missing or invalid id stays 0 and is still passed to the stored procedure.
            Integer.TryParse(Request.QueryString("workflowInfo_id"), workflowInfo_id)

            ' The workflow name arrives Base64-encoded and is only displayed; it is never used to
            ' look anything up.
            Dim name As String = Utility.Base64Decode2(Request.QueryString("name"))

            LoadData(workflowInfo_id, name)
        End If

        SetLabelling()
        ' Formats the result of Identity.IsAdmin into a quoted string and passes it to the
        ' client-side DisplayDebugInfo function on every request, postbacks included.
        Me.ClientScript.RegisterStartupScript(Me.GetType(), "displayDebugInfo", String.Format("<script language=""javascript"" type=""text/javascript"">DisplayDebugInfo('{0}');</script>", Identity.IsAdmin()), False)
    End Sub

    Private Sub SetLabelling()

        btnClose.Text = CULabelling.getString("Close2Button")

        lblObjIDLabel.Text = CULabelling.getString("ObjectIDLabel")
        lblWorkflowLabel.Text = CULabelling.getString("WorkflowLabel")
        lblStartDateLabel.Text = CULabelling.getString("StartDateLabel")
        lblEndDateLabel.Text = CULabelling.getString("EndDateLabel")
        lblUsernameLabel.Text = CULabelling.getString("UsernameLabel")
        lblContactIdLabel.Text = CULabelling.getString("ContactIDLabel")
        lblFirstnameLabel.Text = CULabelling.getString("FirstNameLabel")
        lblLastnameLabel.Text = CULabelling.getString("LastNameLabel")
        lblInfoLabel.Text = CULabelling.getString("WorkflowInformationLabel")
        txtMessage.Value = CULabelling.getString("CopyCutMessageLabel")
        btnCopyInfo.Value = CULabelling.getString("ClipBoardCopyButton")
        btnCopyDebugInfo.Value = CULabelling.getString("ClipBoardCopyButton")
        ' For non-admins the debug caption, text area and copy button are hidden, and LoadData
        ' never fills the debug area for them.
        If Identity.IsAdmin() Then
            lblDebugInfoLabel.Text = CULabelling.getString("DebugInfoLabel")
        Else
            lblDebugInfoLabel.Visible = False
            areaDebugInfo.Visible = False
            btnCopyDebugInfo.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Exceptions from the connection or command are traced and passed on to the caller; LoadData
    ''' treats an empty table as no record.
    ''' </summary>
    Private Function GetWorkflowInfo(ByVal workflowInfo_id As Integer) As DataTable
        Dim conn As SqlConnection = Nothing, reader As IDataReader = Nothing, dt As DataTable = Nothing

        Try
            conn = New SqlConnection(Utility.ConnString)

            conn.Open()

            Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_CU_Get_WORKFLOWINFO_By_ID")
            Utility.AddInputParameter(cmd, "@workflowInfo_id", workflowInfo_id)

            reader = cmd.ExecuteReader()

            dt = New DataTable()

            ' Load reads the whole result set, so the reader can be closed in Finally straight
            ' afterwards.
            dt.Load(reader)
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("udsp_CU_Get_WORKFLOWINFO_By_ID failed for workflowInfo_id {0}: {1}", workflowInfo_id, ex)
            Throw
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If

            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try

        Return dt
    End Function

    Private Sub LoadData(ByVal workflowInfo_id As Integer, ByVal workflowName As String)

        Dim dt As DataTable = GetWorkflowInfo(workflowInfo_id)
        Dim startDate As Date, endDate As Date, info As String = Nothing, debugInfo As String = Nothing

        ' Only the first row is used; an empty result leaves every value label blank.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Dim row As DataRow = dt.Rows(0)

            If Not Convert.IsDBNull(row("obj_id")) Then
                lblObjID.Text = Server.HtmlEncode(row("obj_id").ToString())
            End If

            lblWorkflow.Text = Server.HtmlEncode(workflowName)

            If Not Convert.IsDBNull(row("startdate")) Then
                startDate = CDate(row("startdate"))
                lblStartDate.Text = startDate.ToString("dd.MM.yyyy HH:mm:ss")
            End If

            If Not Convert.IsDBNull(row("enddate")) Then
                endDate = CDate(row("enddate"))
                lblEndDate.Text = endDate.ToString("dd.MM.yyyy HH:mm:ss")
            End If

            If Not Convert.IsDBNull(row("username")) Then
                lblUsername.Text = Server.HtmlEncode(row("username").ToString())
            End If

            If Not Convert.IsDBNull(row("contact_id")) Then
                lblContactId.Text = Server.HtmlEncode(row("contact_id").ToString())
            End If

            If Not Convert.IsDBNull(row("firstname")) Then
                lblFirstname.Text = Server.HtmlEncode(row("firstname").ToString())
            End If

            If Not Convert.IsDBNull(row("surname")) Then
                lblLastname.Text = Server.HtmlEncode(row("surname").ToString())
            End If

            ' The flag is converted to text and then to Double, so "0" and "0.0" both select the
            ' row's own columns. Unlike the other columns, this one has no DBNull check.
            If CDbl(row("isFromDetail").ToString()) = 0 Then
                If Not Convert.IsDBNull(row("info")) Then
                    info = row("info").ToString()
                End If

                If Not Convert.IsDBNull(row("debugInfo")) Then
                    debugInfo = row("debugInfo").ToString()
                End If
            Else
                ' For any non-zero flag, both variables are handed to
                ' Utility.GetWorkflowInfoDetail to fill instead of reading them from this row.
                Utility.GetWorkflowInfoDetail(workflowInfo_id, info, debugInfo)
            End If

            ' info is still Nothing if the row branch found a null column.
            areaInfo.Value = info

            ' Debug text is written into the page only for admins, so non-admins never receive it.
            If Identity.IsAdmin() Then
                areaDebugInfo.Value = debugInfo
            End If
        End If
    End Sub
End Class
