Imports System.Text.RegularExpressions

''' <summary>
''' 044's lists and navigation on a site author's template under the public templates/ (written into the started site):
''' the first active entry of the page's news list (CUObjectSet MaxRows 1, ForceActiveEntryCheck), the web's navigation
''' with each item's sub-pages (a CUNavigation in the ItemTemplate of an open CUNavigation).
''' </summary>
Public Class Part_044_Lists_Tests

    Private Const Markup As String = "<%@ Page AutoEventWireup=""false"" Inherits=""Renmenex.ContentUpdate.CUPage"" %>
<html><body><form runat=""server"">
<cu:CUNavigation runat=""server"" RootObjectId=""2"" Open=""true""><ItemTemplate><li><cu:CUPageLink runat=""server"" Name=""navi"" />
<ul><cu:CUNavigation runat=""server""><ItemTemplate><li class=""sub""><cu:CUPageLink runat=""server"" Name=""navi"" /></li></ItemTemplate></cu:CUNavigation></ul></li></ItemTemplate></cu:CUNavigation>
<cu:CUContainer runat=""server"" Name=""content""><cu:CUObjectSet runat=""server"" Name=""news"" MaxRows=""1"" ForceActiveEntryCheck=""true"">
<ItemTemplate><p class=""entry""><cu:CUField runat=""server"" Name=""headline"" /></p></ItemTemplate></cu:CUObjectSet></cu:CUContainer>
</form></body></html>"

    ''' <summary>The page through the template lists044.aspx.</summary>
    Friend Shared Function Render(pageId As Integer) As String
        Dim file = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "root", "templates", "lists044.aspx")
        If Not IO.File.Exists(file) Then IO.File.WriteAllText(file, Markup)
        Using c = Site.Client()
            Return Html(c.GetAsync("templates/lists044.aspx?Page_id=" & pageId & "&Lang=0").Result)
        End Using
    End Function

    ''' <summary>The texts of the page's entries in the limited list.</summary>
    Friend Shared Function Entries(html As String) As String()
        Return Regex.Matches(html, "<p class=""entry"">([^<]*)</p>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub Limited_list_shows_the_first_active_entry_alone()
        Assert.Equal({"Neue Produkte im Herbst"}, Entries(Render(3)))
    End Sub

    ''' <summary>A field of the entries named by a number past their fields (each has one) shows nothing; the list still shows.</summary>
    <Fact>
    Public Sub Entry_field_numbered_past_the_entrys_fields_leaves_the_list_showing()
        Dim file = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "root", "templates", "fields044.aspx")
        IO.File.WriteAllText(file, Markup.Replace("Name=""headline"" />", "Name=""headline"" /><cu:CUField runat=""server"" Name=""2"" />"))
        Using c = Site.Client()
            Assert.Equal({"Neue Produkte im Herbst"}, Entries(Html(c.GetAsync("templates/fields044.aspx?Page_id=3&Lang=0").Result)))
        End Using
    End Sub

    ''' <summary>The seeded pages that had no caption in German show theirs in the start page's navigation.</summary>
    <Fact>
    Public Sub Start_page_navigation_shows_the_captions_of_the_seeded_pages()
        Dim html = Site.Html(Site.Client(followRedirects:=True).GetAsync("").Result)
        For Each name In {"Bestellung", "Extranet", "Login", "Bibliothek"}
            Assert.Contains("title=""" & name & """>" & name & "</a>", html)
        Next
    End Sub

    ''' <summary>A page that is no content page (a plain ASP.NET page, no current page) shows the web's open navigation.</summary>
    <Fact>
    Public Sub Open_navigation_on_a_page_that_is_no_content_page_shows_the_webs_pages()
        Dim file = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "root", "templates", "plain044.aspx")
        Dim navi = Markup.Substring(Markup.IndexOf("<html>"), Markup.IndexOf("<cu:CUContainer") - Markup.IndexOf("<html>"))
        IO.File.WriteAllText(file, "<%@ Page AutoEventWireup=""false"" %>" & navi & "</form></body></html>")
        Using c = Site.Client()
            Dim r = c.GetAsync("templates/plain044.aspx").Result
            Assert.Equal(Net.HttpStatusCode.OK, r.StatusCode)
            Assert.Contains("title=""Bestellung"">Bestellung</a>", Html(r))
        End Using
    End Sub
End Class
