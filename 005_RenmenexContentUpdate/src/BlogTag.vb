' Renders a tag text box for a content object, together with a jQuery script that turns it into a
' tagator field whose autocomplete list comes from the database.
Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.ApplicationBlocks.Data

Public Class BlogTag
    Inherits Obj

    Public Sub New()

    End Sub

    Private Function LoadSuggestion() As String
        Dim sql As String = "SELECT dbo.udfn_BLOG_Get_AvailableTags(@LanguageCode)"

        Dim metatags = SqlHelper.ExecuteScalar(Utility.ConnString,
                                                   CommandType.Text,
                                                   sql,
                                                   New SqlParameter("@LanguageCode", Me.LanguageCode))


        If metatags IsNot Nothing Then
            ' Wraps the function's result as a JavaScript array literal and escapes "</" so that a
            ' closing script tag in the data cannot end the inline script early. A missing result
            ' gives "[]".
            Return String.Format("[{0}]", metatags.ToString().Replace("</", "<\/"))
        End If

        Return "[]"
    End Function



    Public Function MaskBox(ByVal containerId As Integer) As String
        ' With containerId 3 and Id 7, this gives the name CT3XId7 and the element id tagCT3XId7,
        ' which the script selects.
        Dim n As String = String.Format("CT{0}XId{1}", containerId, Me.Id)

        Dim txtbox As String = String.Format("<input type='text' name='{0}' style='width: 250px' id='tag{0}' value='{1}' class='blog-tagging' />", n, HttpUtility.HtmlEncode(Properties("Value").Value))
        Dim metatags As String = LoadSuggestion()
        Dim script As String = "<script>$(document).ready(function(){ $('#tag" + n + "').tagator(" + "{autocomplete: " + metatags + "}); });</script>"

        Return txtbox & vbCrLf & script
    End Function

End Class
