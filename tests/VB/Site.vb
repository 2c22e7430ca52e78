Imports System.Data.SqlClient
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

    ''' <summary>The first value that sql answers on the database at Dsn.</summary>
    Public Function Scalar(sql As String, ParamArray ps() As SqlParameter) As Object
        Using cn As New SqlConnection(Dsn), cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddRange(ps)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The id of the row that the INSERT sql makes.</summary>
    Public Function NewId(sql As String, ParamArray ps() As SqlParameter) As Integer
        Return CInt(Scalar(sql & "; SELECT @@IDENTITY", ps))
    End Function

    ''' <summary>The object's caption (property field 2) in language 0.</summary>
    Public Function Caption(objId As Integer) As String
        Return CStr(Scalar("SELECT [value] FROM OBJ_PROP_VALUE WHERE obj_id = @o AND obj_prop_field_id = 2 AND language_id = 0", New SqlParameter("@o", objId)))
    End Function
End Module
