' Reads the settings of a PDF object named by the task and gathers them for a conversion. OnStart
' loads the object whose id is in Value1, in the workflow object's language, and passes it to
' Convert only when its class id is 4, logging any exception.
Imports System.Drawing.Imaging
Imports System.Web
Imports Renmenex.Utility.Utility

Public Class PdfBatchConvert
    Inherits ProcessBase
    Public Overrides Sub OnStart()
        Dim objId As Integer
        Dim pdfObj As New Obj
        ' A blank or non-numeric Value1 ends the task silently.
        If Me.Task.Value1.Trim() <> "" Then
            If Int32.TryParse(Me.Task.Value1.Trim, objId) Then
                pdfObj.LanguageCode = Me.Task.Workflow.Obj.LanguageCode
                pdfObj.Load(objId)
                If pdfObj.ClassId = 4 Then ' Pdf class
                    Try
                        Convert(pdfObj)
                        WriteMessage(" PdfBatchConvert executed successfully!!! ")
                    Catch ex As Exception
                        WriteMessage(" Error: " & ex.Message)
                    End Try
                End If
            End If
        End If

    End Sub
    Private Sub Convert(ByVal settingObj As Obj)
        Dim inputFolderPath As String = ""
        Dim outputFolder As String = ""
        Dim layoutName = ""
        ' Fields are matched by upper-cased name, so case does not matter; if a name repeats, the
        ' later field's Value wins.
        For Each field As Obj In settingObj.Fields
            Select Case field.ObjName.ToUpper
                Case "INPUTFOLDERPATH"
                    inputFolderPath = field.Properties("Value").Value
                Case "OUTPUTFOLDER"
                    outputFolder = field.Properties("Value").Value
                Case "LAYOUT"
                    layoutName = field.Properties("Value").Value
            End Select
        Next
    End Sub
End Class
