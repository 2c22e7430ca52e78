Imports System.Web.Security.FormsAuthentication
Imports System.Web.UI
Imports System.Web
Imports Renmenex.MessageHandler
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data


Partial Class LogOut
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session.Abandon()

        System.Web.Security.FormsAuthentication.SignOut()

        If System.Web.HttpContext.Current.Request.Cookies(FormsCookieName) IsNot Nothing Then
            ' Ueberschreibt den Forms-Authentication-Cookie, ansonsten
            ' bleibt der Forms-Auth-Cookie bis zum Ablauf des Timers auf
            ' der Client-Maschine uebrig und der User ist weiterhin angemeldet

            Dim authCookie As HttpCookie = System.Web.HttpContext.Current.Request.Cookies(FormsCookieName)
            authCookie.Expires = DateTime.Now.AddDays(-1.0)
            authCookie.Value = ""
            Response.Cookies.Add(authCookie)

        End If
        Response.Redirect("Default.aspx")
    End Sub

End Class
