Imports System.Text
Imports Microsoft.ApplicationBlocks.Data

Public Class ProductDocumentDownload
  Inherits Obj

  Dim mValue As String
  Dim mProp As New CUProperty

  Sub New()

  End Sub

  ''' <summary>
  ''' Clears the stored value before the base class runs its own unload.
  ''' </summary>
  Public Overrides Sub Unload()
    mValue = ""

    MyBase.Unload()
  End Sub


  ''' <summary>
  ''' Passing an empty name makes the full overload derive the field name from containerId and Id.
  ''' </summary>
  Public Overridable Function MaskBox(ByVal containerId As Integer) As String
    Return MaskBox(containerId, "")
  End Function

  Public Overridable Function MaskBox(ByVal containerId As Integer, ByVal name As String) As String
    Dim math = False
    Dim objName As String

    ' An explicit name also skips the lock check, so that select is never disabled.
    If name <> "" Then
      objName = name
      math = False
    Else
      If containerId = 0 Then
        objName = "Id" & Me.Id
      Else
        objName = "CT" & containerId & "XId" & Me.Id
      End If

      ' An empty "locked" or "false" in any letter case defers to IsReadOnly. Any other value,
      ' such as "true" or "1", disables the select.
      If Properties("locked").Value = "" OrElse Properties("locked").Value.ToLower = "false" Then
        math = IsReadOnly
      Else
        math = True
      End If
    End If

    Dim disabledFlag = ""
    If math Then disabledFlag = "disabled=""disabled"""

    Dim value = Properties("Value").Value

    Dim item As String
    Dim text As String

    Dim params(0) As SqlClient.SqlParameter
    params(0) = New SqlClient.SqlParameter
    params(0).ParameterName = "@langId"
    params(0).SqlValue = LanguageCode

    ' The stored procedure returns download types for the language in LanguageCode. Column 0
    ' becomes the option value and column 1 its label.
    Dim reader As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, _
                                                                              CommandType.StoredProcedure, _
                                                                              "udsp_PROD_Get_DownloadType", _
                                                                              params)

    Dim sb As New StringBuilder
    sb.AppendLine(String.Format("<select name=""{0}"" {1}>", objName, disabledFlag))
    sb.AppendLine("<option value=""""></option>")
    ' The Finally block closes the reader even when building the markup throws.
    Try
    Do While reader.Read
      item = reader(0).ToString
      text = reader(1).ToString
      ' The option whose value equals "Value" as text gets selected="selected".
      sb.AppendLine(String.Format("<option value=""{0}"" {2}>{1}</option>", item, text, IIf(value = item, "selected=""selected""", "")))
    Loop
    sb.AppendLine(String.Format("</select>"))
    Finally
      reader.Close()
    End Try

    Return sb.ToString
  End Function
End Class
