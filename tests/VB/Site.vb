Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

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

    ''' <summary>The object's caption (property field 0) in language 0.</summary>
    Public Function Caption(objId As Integer) As String
        Return CStr(Scalar("SELECT [value] FROM OBJ_PROP_VALUE WHERE obj_id = @o AND obj_prop_field_id = 0 AND language_id = 0", New SqlParameter("@o", objId)))
    End Function

    ''' <summary>The CU back end's folder, relative to BaseUrl.</summary>
    Public Const Tool As String = "ContentUpdate/tool/"

    ''' <summary>GETs the back-end page, or POSTs the form to it.</summary>
    Public Function Send(client As HttpClient, page As String, Optional form As Dictionary(Of String, String) = Nothing) As HttpResponseMessage
        If form Is Nothing Then Return client.GetAsync(Tool & page).Result
        Return client.PostAsync(Tool & page, New FormUrlEncodedContent(form)).Result
    End Function

    Public Function Html(response As HttpResponseMessage) As String
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>What a browser posts back: its inputs (checked boxes only; no buttons, images or files), the selected
    ''' options, with changes.</summary>
    Public Function Form(page As String, ParamArray changes() As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(page, "<input([^>]*)>")
            Dim name = Regex.Match(m.Groups(1).Value, "name=""([^""]+)""")
            Dim value = Regex.Match(m.Groups(1).Value, "value=""([^""]*)""")
            Dim type = Regex.Match(m.Groups(1).Value, "type=""([^""]+)""").Groups(1).Value
            If Not name.Success OrElse {"submit", "button", "image", "file"}.Contains(type) OrElse
               ((type = "checkbox" OrElse type = "radio") AndAlso Not m.Value.Contains("checked")) Then Continue For
            fields(name.Groups(1).Value) = WebUtility.HtmlDecode(value.Groups(1).Value)
        Next
        For Each m As Match In Regex.Matches(page, "<select[^>]*name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim selected = Regex.Match(m.Groups(2).Value, "<option (?:selected=""selected"" value=""([^""]*)""|value=""([^""]*)"" selected=""selected"")")
            Dim first = Regex.Match(m.Groups(2).Value, "<option value=""([^""]*)""")
            If selected.Success Then fields(m.Groups(1).Value) = WebUtility.HtmlDecode(selected.Groups(1).Value & selected.Groups(2).Value) Else If first.Success Then fields(m.Groups(1).Value) = WebUtility.HtmlDecode(first.Groups(1).Value)
        Next
        For i = 0 To changes.Length - 2 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Return fields
    End Function

    ''' <summary>A client with the cookies of the administrator's login (admin / admin) through the back end's Login.aspx.</summary>
    Public Function Admin() As HttpClient
        Dim client = Site.Client(cookies:=New CookieContainer())
        Dim login = Send(client, "Login.aspx", Form(Html(Send(client, "Login.aspx")),
                         "Login1$UserName", "admin", "Login1$Password", "admin", "Login1$LoginButton", "Login"))
        Assert.Equal(HttpStatusCode.Redirect, login.StatusCode)
        Return client
    End Function
End Module
