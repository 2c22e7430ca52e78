Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 044's public-site controls through the started public site: the seed's start page ("index", template
''' /templates/start.aspx, inheriting CUPage) at "/", the newsletter landing page (CULandingPage), and the library page
''' in arrange mode (CUPlaceholder, CULibrary, CUContainerLibrary).
''' </summary>
Public Class Part_044_Tests

    Private Shared Function GetPage(url As String) As String
        Using c = Site.Client(followRedirects:=True)
            Dim r = c.GetAsync(url).Result
            Dim body = r.Content.ReadAsStringAsync().Result
            Assert.True(r.StatusCode = HttpStatusCode.OK, url & " -> " & CInt(r.StatusCode) & vbLf & body)
            Return body
        End Using
    End Function

    Private Shared Function Clicks(deliveryId As Integer) As List(Of Object())
        Dim rows As New List(Of Object())
        Using cn As New SqlConnection(Site.Dsn)
            cn.Open()
            Using cmd As New SqlCommand("SELECT fk_contact_id, fk_obj_id, obj_type, target FROM NL_DELIVERY_CLICKACTION WHERE fk_newsletterdelivery_id = @d", cn)
                cmd.Parameters.AddWithValue("@d", deliveryId)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim row(3) As Object
                        rd.GetValues(row)
                        rows.Add(row)
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    <Fact>
    Public Sub Start_page_at_the_root_renders_the_seeded_content_through_the_CU_controls()
        Dim html = GetPage("")
        Assert.Contains("Willkommen bei Renmenex", html)          ' CUField in CUContainer "content"
        Assert.Contains("logo.png", html)                         ' CUImage
        Assert.Contains("http://www.example.com/partner", html)   ' CULink
        Assert.Contains("broschuere.pdf", html)                   ' CUFile
        Assert.Contains("Neue Produkte im Herbst", html)          ' CUObjectSet "news", its two entries
        Assert.Contains("Messe in Bern", html)
        Assert.Contains("Teaser des Hauptbereichs", html)         ' CUPlaceholder "main" loads the part teaser.ascx
        Assert.Contains("Startseite", html)                       ' CUNavigation over the web's pages
        Assert.Contains("Über uns", html)
    End Sub

    <Fact>
    Public Sub Start_page_in_English_takes_the_values_of_language_3()
        Dim html = GetPage("templates/start.aspx?Page_id=3&Lang=3")
        Assert.Contains("Welcome to Renmenex", html)
        Assert.Contains("Fair in Bern", html)
        Assert.DoesNotContain("Willkommen bei Renmenex", html)
    End Sub

    <Fact>
    Public Sub Start_template_with_an_unknown_page_id_still_shows_the_navigation()
        Dim html = GetPage("templates/start.aspx?Page_id=999")
        Assert.Contains("Startseite", html)
    End Sub

    <Fact>
    Public Sub Landing_page_logs_the_newsletter_click()
        GetPage("templates/landing.aspx?Page_id=4415&di=4701&ci=1&ph=4402")
        Dim rows = Clicks(4701)
        Assert.Single(rows)
        Assert.Equal(1, CInt(rows(0)(0)))
        Assert.Equal(4402, CInt(rows(0)(1)))
        Assert.Equal(12, CInt(rows(0)(2)))
        Assert.Contains("/templates/landing.aspx?page_id=4415&ph=4402", CStr(rows(0)(3)))
    End Sub

    <Fact>
    Public Sub Landing_page_without_contact_or_with_a_bad_id_logs_nothing_and_still_renders()
        Assert.Contains("Willkommen bei Renmenex", GetPage("templates/landing.aspx?Page_id=4415&di=4702&ph=4402"))
        Assert.Empty(Clicks(4702))
        GetPage("templates/landing.aspx?Page_id=4415&di=4703&ci=abc&ph=4402")
        Assert.Empty(Clicks(4703))
    End Sub

    ''' <summary>In arrange mode the library page loads its drag-and-drop scripts where the code names them (005's
    ''' Page.DragNDropScript, CULibrary), which define what its controls call; the drop of the library's copy of the
    ''' teaser on the placeholder "main", sent where the script sends it, puts a new part in it, which the page shows.</summary>
    <Fact>
    Public Sub Arrange_mode_loads_the_drag_scripts_and_a_dropped_part_lands_in_its_placeholder()
        Dim client = Admin(), url = "templates/library.aspx?Page_id=4492&arrange=true"
        Dim page = Html(client.GetAsync(url).Result)
        Assert.Contains("<script language=""javascript"" src=""/contentupdate/tool/js/DragnDrop.js""", page)
        Dim scripts = String.Concat(From m In Regex.Matches(page, "<script[^>]* src=""([^""]+)""").Cast(Of Match)() Select Html(client.GetAsync(m.Groups(1).Value).Result))
        For Each m As Match In Regex.Matches(page, "(?:on\w+=""|javascript:)(\w+)\(")
            Assert.Contains("function " & m.Groups(1).Value & "(", scripts)
        Next
        Dim manager = Regex.Match(scripts, "open\('GET', '([^']+\.ashx)\?CUControlId=").Groups(1).Value
        Assert.Equal("reload", Html(client.GetAsync(manager & "?CUControlId=4494&CUSourceId=-2&CUTargetId=4411&Position=1").Result))
        Dim copy = CInt(Scalar("SELECT MAX(r.child_obj_id) FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = 4411 AND o.objname = 'teaser'"))
        Assert.Contains("Control_DragStart(4411," & copy & ",this)", Html(client.GetAsync(url).Result))
    End Sub
End Class
