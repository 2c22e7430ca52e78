Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http

''' <summary>
''' 044's public-site controls through the started public site: the seed's start page ("index", template
''' /templates/start.aspx, inheriting CUPage) at "/", and the newsletter landing page (CULandingPage).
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
End Class
