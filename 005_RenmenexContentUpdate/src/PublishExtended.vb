' Extends the base publish task so task values choose which webs and objects are published.
' OnStart resets the publish collections and records the root object's webs and whether it is a
' detail page. It then reads the target webs from Value2, caches each web's URL-rewrite setting,
' and loads pages, images and files according to Value1 with the filters in Value3 to Value5.
' Pages are published first, then images, then files; any exception is appended to the DevLog
' entry opened at the start and ends the run.
Imports System.IO
Imports System.Web
Imports Renmenex.Utility.CUFile
Imports System.Linq

Public Class PublishExtended
	Inherits Publish
	Public Overrides Sub OnStart()
		PagesToPublish = New Objects
		ImagesToPublish = New Objects
		FilesToPublish = New Objects
		TargetWebs = New Webs
		IsActiveUrlRewriteInWebs = New Dictionary(Of Integer, Boolean)
		Dim logId As Integer
		Try

			Dim currentObj = Me.Task.Workflow.Obj
			Me.rootPublishWebIds = currentObj.Webs.Cast(Of Web).[Select](Function(w) w.Id).ToList()
			Me.isRootDetailPage = UtilCommon.IsDetailPage(currentObj)

			logId = DevLog.Write(NameOf(PublishExtended), "", $"objId = {currentObj.Id}", "PublishExtended start")

			WriteMessage(" Preparing Pages.....")
			' Value2 holds one web id or a comma-separated list; a non-numeric id throws and is
			' caught below. An empty Value2 uses the object's own webs.
			If Me.Task.Value2 <> "" Then
				If InStr(Me.Task.Value2, ",") > 0 Then
					Dim strWebs() As String = Split(Me.Task.Value2, ",")
					For i = 0 To UBound(strWebs)
						TargetWebs.Add(CInt(strWebs(i)))
					Next
				Else
					TargetWebs.Add(CInt(Me.Task.Value2))
				End If
			Else
				TargetWebs = currentObj.Webs
			End If

			'get web setting UrlRewrite
			For Each targetWeb As Web In TargetWebs
				' Dictionary.Add throws on a repeated key, so a duplicate web id in Value2 aborts
				' the run.
				IsActiveUrlRewriteInWebs.Add(targetWeb.Id, UrlRewriteUtils.CheckAllowUrlRewrite(targetWeb.Id))
			Next

			If Me.Task.Value1 <> "" Then
				' "0" loads everything from the object's web, skipping images or files whose
				' setting is "None".
				If Me.Task.Value1 = "0" Then
					WriteMessage("Publishing all Pages.....")
					loadPagesToPublish(currentObj.Web, Me.Task.Value3)
					If Me.Task("PublishImages").Value <> "None" Then
						loadImagesToPublish(currentObj.Web, Me.Task.Value4)
					End If
					If Me.Task.Value5 <> "None" Then
						loadFilesToPublish(currentObj.Web, Me.Task.Value5)
					End If
				Else
					If InStr(Me.Task.Value1, ",") > 0 Then
						Dim injObjIds() As String = Split(Me.Task.Value1, ",")
						For i As Integer = 0 To injObjIds.Length - 1
							' The same object is reloaded for each id, so PublishPage below
							' receives the last id in the list.
							currentObj.Load(CInt(injObjIds(i)))
							loadPagesToPublish(currentObj, Me.Task.Value3)
							loadImagesToPublish(currentObj, Me.Task.Value4)
							loadFilesToPublish(currentObj, Me.Task.Value5)
						Next
					Else
						currentObj.Load(CInt(Me.Task.Value1))
						loadPagesToPublish(currentObj, Me.Task.Value3)
						loadImagesToPublish(currentObj, Me.Task.Value4)
						loadFilesToPublish(currentObj, Me.Task.Value5)
					End If
				End If
			Else
				loadPagesToPublish(currentObj, Me.Task.Value3)
				loadImagesToPublish(currentObj, Me.Task.Value4)
				loadFilesToPublish(currentObj, Me.Task.Value5)
			End If

			WriteMessage(PagesToPublish.Count & " Page(s) " & Me.Task.Value3)
			WriteMessage(ImagesToPublish.Count & " Image(s) " & Me.Task.Value4)
			WriteMessage(FilesToPublish.Count & " File(s) " & Me.Task.Value5)

			PublishPage(currentObj)
			FileUpload(ImagesToPublish)
			FileUpload(FilesToPublish)
			DevLog.Append(logId, "End PublishExtended")
		Catch ex As System.Exception
			DevLog.Append(logId, ex.Message)
			WriteMessageDebug("Error happen at the [PublishExtended.vb].OnStart function:" & vbNewLine & ex.Message)
		End Try

	End Sub
	''' <summary>
	''' After the base save, Value3 to Value6 are copied into the named task properties.
	''' </summary>
	Public Overrides Sub SaveEditorData()
		MyBase.SaveEditorData()
		Me.Task("PublishSubPages").Value = Me.Task.Value3
		Me.Task("PublishImages").Value = Me.Task.Value4
		Me.Task("PublishFiles").Value = Me.Task.Value5
		Me.Task("PublishFTPServer").Value = Me.Task.Value6
	End Sub

End Class
