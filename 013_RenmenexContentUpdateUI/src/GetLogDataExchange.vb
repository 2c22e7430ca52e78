Imports Ionic.Zip

''' <summary>
''' An HTTP handler that turns posted form fields into a get-data log entry and hands it to
''' DataExchange.SaveGetDataLog. IRequiresSessionState gives it access to session state.
''' </summary>
Public Class GetLogDataExchange
	Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

#Region " IHttpHandler Members "

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest

        ' Any failure is written to DevLog with only the exception message. In both cases the
        ' handler writes no response body.
        Try
            Dim clientGet As New LogGetDataExchangeCommand
            Dim exchangeSession As New Session()
            ' The client id comes from the CU setting, not from the request. The same id is also
            ' set on the command.
            exchangeSession.ClientId = Utility.GetClientIdFromCuSetting()
            exchangeSession.Username = UtilCommon.GetRequestForm("Username", String.Empty)
            exchangeSession.SessionKey = UtilCommon.GetRequestForm("SessionId", String.Empty)
            exchangeSession.IpAddress = UtilCommon.GetRequestForm("IPAddress", String.Empty)
            exchangeSession.UserAgent = UtilCommon.GetRequestForm("UserAgent", String.Empty)
            exchangeSession.LanguageBrowser = UtilCommon.GetRequestForm("LanguageBrowser", String.Empty)
            exchangeSession.OS = UtilCommon.GetRequestForm("OS", String.Empty)
            exchangeSession.Browser = UtilCommon.GetRequestForm("Browser", String.Empty)
            exchangeSession.UserAgent = UtilCommon.GetRequestForm("UserAgent", String.Empty)
            ' Begin and end access both get the current time, so the logged session has zero
            ' duration.
            exchangeSession.DateBeginAccess = DateTime.Now()
            exchangeSession.DateEndAccess = DateTime.Now()

            clientGet.Session = exchangeSession
            clientGet.ClientId = Utility.GetClientIdFromCuSetting()
            ' DateTime.MinValue and DateTime.MaxValue are passed as the fallbacks, so a missing
            ' bound leaves that side of the range at its extreme.
            clientGet.DateGetFrom = UtilCommon.GetRequestForm("DateGetFrom", DateTime.MinValue)
            clientGet.DateGetTo = UtilCommon.GetRequestForm("DateGetTo", DateTime.MaxValue)
            clientGet.GetParameter = UtilCommon.GetRequestForm("Parameter", String.Empty)
            clientGet.ErrorMessage = UtilCommon.GetRequestForm("Error", String.Empty)
            clientGet.Filenames = UtilCommon.GetRequestForm("Filenames", String.Empty)

            DataExchange.SaveGetDataLog(clientGet)
        Catch ex As Exception
            DevLog.Write("GetLogDataExchange", ex.Message)
        End Try
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            ' Returns False, so ASP.NET creates a new instance for each request.
            Return False
        End Get
    End Property

#End Region

End Class
