Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.Contact
Public Class CULandingPage
    Inherits CUPage

    ''' <summary>
    ''' Records a newsletter click only when both di and ci are present and non-empty. Any
    ''' exception, such as a non-numeric id, is swallowed so the landing page still renders.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                If Not Request.QueryString("di") Is Nothing And Not Request.QueryString("ci") Is Nothing Then
                    If Request.QueryString("di") <> "" And Request.QueryString("ci") <> "" Then
                    ' The stored target keeps only page_id and ph from the query string, rebuilt
                    ' as plain http on the current host and path.
                    SaveDeliveryAction(Request.QueryString("di"), Request.QueryString("ph"), Request.QueryString("ci"), "12", "http://" & Request.Url.Host & Request.Url.AbsolutePath & "?page_id=" & Request.QueryString("page_id") & "&ph=" & Request.QueryString("ph"))
                    End If
            End If
            Catch ex As Exception

            End Try
    End Sub

    ''' <summary>
    ''' Writes one click row through a stored procedure. Convert.ToInt32 turns a missing ph
    ''' (Nothing) into 0 but throws on non-numeric text, which Page_Load catches.
    ''' </summary>
    Private Sub SaveDeliveryAction(ByVal NewsletterDeliveryID As String, ByVal ObjektID As String, ByVal ContactID As String, ByVal ObjektType As String, ByVal TargetURL As String)
        Dim param(4) As SqlParameter
        Dim cmd_ID As String
        param(0) = New SqlParameter("@contact_id", SqlDbType.Int)
        param(0).Value = Convert.ToInt32(ContactID)
        param(1) = New SqlParameter("@obj_id", SqlDbType.Int)
        param(1).Value = Convert.ToInt32(ObjektID)
        param(2) = New SqlParameter("@newsletterdelivery_id", SqlDbType.Int)
        param(2).Value = Convert.ToInt32(NewsletterDeliveryID)
        param(3) = New SqlParameter("@target", SqlDbType.NVarChar, 1024)
        param(3).Value = TargetURL
        param(4) = New SqlParameter("@obj_type", SqlDbType.Int)
        param(4).Value = Convert.ToInt32(ObjektType)
        cmd_ID = "NL_SaveDeliveryClickAction"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, cmd_ID, param)
    End Sub

End Class
