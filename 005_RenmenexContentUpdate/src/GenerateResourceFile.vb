Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.IO
Imports Newtonsoft.Json
Imports System.Web

''' <summary>
''' Prepare Json file on clientapp for sending to ESB
''' </summary>
Public Class GenerateResourceFile
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        Try
            Dim baseObj As New Obj
            baseObj = Me.Task.Workflow.Obj

            If Me.Task.CheckBox = False Or Me.Task.Checked = True Then
                ' Enum.Parse is case-sensitive and throws on an unknown name. The catch below then
                ' only logs, and no file is written.
                Dim actionType As ExchangeActionType =
                    [Enum].Parse(GetType(ExchangeActionType), Me.Task.Value2)
                Dim currentWeb As Web = baseObj.Web
                Dim webId As Integer = 0
                Dim templateUrl As String = Me.Task.Value3 'url maps to template file page
                Dim storedFolderPath As String = Me.Task.Value4 'path is used to keep json file

                'Must start with "~"
                If Not storedFolderPath.StartsWith("~") Then
                    storedFolderPath = "~" + storedFolderPath
                End If
                storedFolderPath = HttpContext.Current.Server.MapPath(storedFolderPath)

                ' The web id comes from Value1 first, then the object's WebId. If that is still
                ' not positive, the WebId query parameter is tried.
                If Not Integer.TryParse(Me.Task.Value1, webId) Then
                    webId = baseObj.WebId
                End If

                If webId <= 0 AndAlso HttpContext.Current IsNot Nothing Then
                    If HttpContext.Current.Request.QueryString("WebId") IsNot Nothing Then
                        Integer.TryParse(HttpContext.Current.Request.QueryString("WebId"), webId)
                    End If
                End If

                ' The web is reloaded only when the resolved id differs from the object's own web.
                If (Not currentWeb.Id = webId) Then
                    currentWeb.Load(webId)
                End If

                SaveJsonFile(currentWeb, baseObj, templateUrl, storedFolderPath, actionType)
            End If
        Catch ex As Exception
            DevLog.Write("GenerateResourceFile", ex.Message)
        End Try
    End Sub

#Region "Generate json file in clientapp"
    ''' <summary>
    ''' Using for ContentUpdate task
    ''' </summary>
    Public Shared Function GenerateJsonContent(ByVal webId As Integer, ByVal objId As Integer, ByVal templateUrl As String, exchangeActionStatus As ExchangeActionStatus) As String
        ' The enum formats as its name. Worked example: templateUrl "/x.aspx", web 5, object 42,
        ' Modified gives "/x.aspx?webId=5&objId=42&action=Modified".
        Dim getUrl As String = String.Format("{0}?webId={1}&objId={2}&action={3}", templateUrl, webId, objId, exchangeActionStatus)
        Dim content As String = String.Empty
        Dim cacheStatus As String = String.Empty

        Renmenex.Utility.CUWebPage.__GetString(getUrl, content, cacheStatus)

        Return content
    End Function

    ''' <summary>
    ''' Save json file in the stored folder and return true if file not exists or old content is different with new content
    ''' </summary>
    Public Shared Function SaveJsonFile(web As Web, obj As Obj, templateUrl As String, storedFolderPath As String, exchangeActionType As ExchangeActionType) As Boolean
        Dim jsonContent As String = String.Empty
        ' One file per object, such as "42.json". Each run overwrites it.
        Dim fileName As String = String.Format("{0}.json", obj.Id.ToString())
        Dim filePath As String = Path.Combine(storedFolderPath, fileName)
        Dim fileExists As Boolean = IO.File.Exists(filePath)
        Dim needUpdate As Boolean = True

        If (Not Directory.Exists(storedFolderPath)) Then
            Directory.CreateDirectory(storedFolderPath)
        End If

        'Status will be new if file not exist or Deleted Action
        Dim actionStatus As ExchangeActionStatus = ExchangeActionStatus.[New]

        'Check resource and agencyId is valid or not
        If Not UtilPublishCheck.CheckResourceIsValid(Utility.GetClientIdFromCuSetting(), web.Id, obj.Id) Then
            exchangeActionType = ExchangeActionType.Delete
        End If

        'If file is not exist or exchangeActionType is delete, Generate by Web API
        If (fileExists) Then
            If exchangeActionType = ExchangeActionType.Delete Then
                actionStatus = ExchangeActionStatus.Deleted
            Else
                actionStatus = ExchangeActionStatus.Modified
            End If

            jsonContent = GenerateJsonContent(web.Id, obj.Id, templateUrl, actionStatus)
            Dim oldContent As String = IO.File.ReadAllText(filePath)
            ' An exact comparison: identical content is not rewritten, and the function returns
            ' False.
            needUpdate = Not oldContent.Equals(jsonContent)
        Else
            jsonContent = GenerateJsonContent(web.Id, obj.Id, templateUrl, actionStatus)
        End If

        ' Content carrying the "##INACTIVE##" marker is never written, and the function returns
        ' False.
        If (needUpdate And Not jsonContent.Contains("##INACTIVE##")) Then
            ' The encoding is UTF-8 without a byte order mark.
            Dim fileEncoding As New UTF8Encoding(False)
            IO.File.WriteAllText(filePath, jsonContent, fileEncoding)

            If exchangeActionType = ExchangeActionType.Delete Then
                'Get child of obj(with active)
                '--------------------
                Dim lstIdsChild As New List(Of Integer)
                lstIdsChild = UtilPublishCheck.GetReferenceChildrenIdsForSync(obj.Id.ToString, Utility.GetClientIdFromCuSetting, web.Id, ExchangeActionStatus.None)
                Dim lstIdsExchange As String = obj.Id.ToString

                For Each childId As Integer In lstIdsChild
                    Dim fileChildName As String = String.Format("{0}.json", childId)
                    Dim filePathChild As String = Path.Combine(storedFolderPath, fileChildName)
                    Dim fileExistsChild As Boolean = IO.File.Exists(filePathChild)

                    'Process if file exists only
                    If fileExistsChild Then
                        Dim jsonContentChild As String = IO.File.ReadAllText(filePathChild)

                        If Not String.IsNullOrEmpty(jsonContentChild) Then
                            'Change status of json to deleted, just a simple way because other info is not changed
                            jsonContentChild = jsonContentChild.Replace("""action"":""Modified""", String.Format("""action"":""{0}""", ExchangeActionStatus.Deleted))
                            jsonContentChild = jsonContentChild.Replace("""action"":""New""", String.Format("""action"":""{0}""", ExchangeActionStatus.Deleted))

                            IO.File.WriteAllText(filePathChild, jsonContentChild, fileEncoding)
                            ' This builds a comma list like "42,57,61". It holds the object plus
                            ' only those children whose files were rewritten.
                            lstIdsExchange = String.Format("{0},{1}", lstIdsExchange, childId)
                        End If
                    End If
                Next

                'Sync status to true (because file are deleted) to sending to ESB and DB  if have process files
                'Just process child of obj and obj in sending page to ESB
                '--------------------
                UtilPublishCheck.ResetReferenceSync(lstIdsExchange, Utility.GetClientIdFromCuSetting, web.Id, True, False)

                '---------------------
            End If


            Return True
        Else
            Return False
        End If

    End Function

#End Region
End Class
