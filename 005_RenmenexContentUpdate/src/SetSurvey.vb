' Lets an editor choose the survey attached to the workflow object. RenderEditorHtml loads a
' survey root by name (Task.Value1) and by a property (Task.Value2) that must equal the current
' object's value for that property, lists its surveys in a select named "cusurveyid", and
' preselects the one stored in the surveyid field. SaveEditorData writes the posted id back into
' that field.
Imports System.Web.UI
Imports System.Web

Public Class SetSurvey
    Inherits ProcessBase

    Public Overrides Sub RenderEditorHtml(ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim currentObj As Obj = Task.Workflow.Obj
        Dim surveyidstring As String = currentObj.Properties(Task.Value2).Value
        Dim surveyRoot As New Obj()
        surveyRoot.LoadByNameAndProperty(Task.Value1, Task.Value2, surveyidstring)

        writer.WriteFullBeginTag("tr")
        writer.WriteFullBeginTag("td")
        writer.Write(Task.Caption)
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")
        writer.WriteBeginTag("select")
        writer.WriteAttribute("name", "cusurveyid")
        writer.WriteAttribute("id", "cusurveyid")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.WriteBeginTag("option")
        ' The empty first option lets the editor clear the selection, which then saves "" into
        ' surveyid.
        writer.WriteAttribute("value", "")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.WriteEndTag("option")
        For Each survey As Obj In surveyRoot.Surveys
            writer.WriteBeginTag("option")
            writer.WriteAttribute("value", survey.Id.ToString())
            If currentObj.Fields("surveyid").Value = survey.Id.ToString() Then
                writer.WriteAttribute("selected", "selected")
            End If
            writer.Write(HtmlTextWriter.TagRightChar)
            writer.Write(survey.Caption)
            writer.WriteEndTag("option")
        Next
        writer.WriteEndTag("select")
        writer.WriteEndTag("td")
        writer.WriteEndTag("tr")

    End Sub

    Public Overrides Sub SaveEditorData()
        Dim currentObj As Obj = Task.Workflow.Obj
        Dim params As Specialized.NameValueCollection = HttpContext.Current.Request.Form

        ' When the select was not posted, surveyid keeps its old value.
        If Not params("cusurveyid") Is Nothing Then
            currentObj.Fields("surveyid").Value = params("cusurveyid").ToString()
        End If
    End Sub

End Class
