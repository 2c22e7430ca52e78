Imports System.Net
Imports System.Net.Http

' The tests share one database and the scheduler runs every due workflow: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestFramework("Tests.Framework", "VBTests")>

''' <summary>Once code runs inside a request, Mono reads the settings of the whole process from the application's
''' web.config (test.sh writes it from test.config): so every test runs as that application, from the start.</summary>
Public Class Framework
    Inherits Xunit.Sdk.XunitTestFramework
    Public Sub New(sink As Xunit.Abstractions.IMessageSink)
        MyBase.New(sink)
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
    End Sub
End Class

''' <summary>The started applications (test.sh sets CU_BASE_URL and CU_DSN).</summary>
Public Module Site
    Public ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("CU_BASE_URL"), "http://127.0.0.1:8080").TrimEnd("/"c)
    Public ReadOnly Dsn As String = If(Environment.GetEnvironmentVariable("CU_DSN"), "Data Source=127.0.0.1,1433;Initial Catalog=cu;User ID=cu;Password=cu;Enlist=false")

    Public Function Client(Optional followRedirects As Boolean = False, Optional cookies As CookieContainer = Nothing) As HttpClient
        Dim handler As New HttpClientHandler With {.AllowAutoRedirect = followRedirects, .CookieContainer = If(cookies, New CookieContainer())}
        Return New HttpClient(handler) With {.BaseAddress = New Uri(BaseUrl & "/"), .Timeout = TimeSpan.FromSeconds(120)}
    End Function
End Module
