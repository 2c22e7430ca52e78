' Helpers for an XML import and export process that works over a tree of Obj nodes. Recursive,
' case-insensitive lookups by ObjName find setting nodes and read their "Value" property. Status
' helpers move relations to published or changed after an import. SendNotification builds a mail
' from a settings subtree, filling bracketed XMLMailParams field names into its subject and body.
' Smaller helpers edit file names and order language ids so the default language comes first.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Text

Imports Renmenex.Utility

Public Class XMLImportExportUtility

#Region "1. Common"

	''' <summary>
	''' A missing property yields "" rather than Nothing.
	''' </summary>
	Public Shared Function getvalue(ByVal obj As Obj, ByVal propertyname As String) As String
		Dim result As String = ""
		If Not (obj.Properties(propertyname) Is Nothing) Then
			result = obj.Properties(propertyname).Value
		End If

		Return result
	End Function


#End Region

#Region "2. XMLImport"
	''' <summary>
	''' Depth-first search that checks the node itself before its children, so the first match in
	''' child order wins. Returns Nothing when no node in the subtree matches.
	''' </summary>
	Public Shared Function getSettingObject(ByVal parentObj As Obj, ByVal settingname As String) As Obj
		Dim result As Obj = Nothing
		If parentObj.ObjName.ToUpper = settingname.ToUpper Then
			Return parentObj
		Else
			For Each obj As Obj In parentObj.Objects
				result = getSettingObject(obj, settingname)
				If Not result Is Nothing Then
					Exit For
				End If
			Next
			Return result
		End If
	End Function
	Public Shared Function getSettingCheckbox(ByVal parentObj As Obj, ByVal settingname As String) As Boolean
		Dim onoffvalue As String = ""
		Dim optionvalue As String = ""
		Dim settingObj As Obj = getSettingObject(parentObj, settingname)
		If Not settingObj Is Nothing Then
			If Not (settingObj.Properties("Value") Is Nothing) Then
				onoffvalue = settingObj.Properties("Value").Value
			End If
			If Not (settingObj.Properties("Options") Is Nothing) Then
				optionvalue = settingObj.Properties("Options").Value
			End If
			' The checkbox counts as on only when Value is non-empty and equal to Options. For
			' example, Value "1" with Options "1" gives True, while an empty Value always gives
			' False.
			If Not String.IsNullOrEmpty(onoffvalue) And onoffvalue = optionvalue Then
				Return True
			End If
		End If
		Return False
	End Function
	''' <summary>
	''' Unlike getSettingObject, a node whose name matches but whose Value is empty does not end the
	''' search, so the loop moves on to later siblings. A matching node's own children are never
	''' searched.
	''' </summary>
	Public Shared Function getValueInChildObject(ByVal obj As Obj, ByVal propertyname As String) As String
		Dim result As String = ""
		If obj.ObjName.ToUpper = propertyname.ToUpper Then
			If Not (obj.Properties("Value") Is Nothing) Then
				result = obj.Properties("Value").Value
			End If
		Else
			For Each child As Obj In obj.Objects
				result = getValueInChildObject(child, propertyname)
				If result <> "" Then
					Exit For
				End If
			Next
		End If
		Return result
	End Function
	Public Shared Sub ChangeAllStatus(ByVal obj As Obj)
		If Not obj Is Nothing Then
			Dim rel As Relation
			For Each child As Obj In obj.Objects
				rel = New Relation()
				rel.ParentId = obj.Id
				rel.ChildId = child.Id
				rel.Load()
				' Master relations keep their status, and every other child relation is set to
				' Published.
				If rel.RelationType = RelationType.Master Then
					'Do nothing
				Else
					rel.Status = RelationStatus.Published
				End If
			Next
		End If
	End Sub
	Public Shared Sub ChangeStatusForXMLImport(ByVal obj As Obj)
		If Not obj Is Nothing Then
			Dim sql As New StringBuilder
			' Only relation rows whose status is currently 0 or 3 are moved to 1. Rows with any
			' other status are left untouched.
			If obj.ClassId = CUClass.Container Then
				sql.Append("UPDATE OBJ_RELATIONS SET status = 1 ")
				sql.AppendFormat("WHERE parent_obj_id IN (select obj_id from GetParentObjects(0, {0})", obj.Id)
				sql.AppendFormat("						  where obj_class_id = 3 and child_ID = {0}) ", obj.Id)
				sql.Append("		AND status in (0, 3) ")
				SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql.ToString)

				' Change the status of all relations of the parent objects to changed
				Dim rel As Relation
				For Each parent As Obj In obj.GetParentObjects(CUClass.Page)
					For Each rel In parent.Relations
						' Each relation of every page that is a parent of this container ends up
						' Changed.
						If rel.Status <> RelationStatus.Changed Then
							rel.Status = RelationStatus.Changed
						End If
					Next
				Next
			ElseIf obj.ClassId = CUClass.ObjectSet Then
				sql.Append("UPDATE OBJ_RELATIONS SET status = 1 ")
				sql.AppendFormat("WHERE child_obj_id IN (select obj_id from GetParentObjects(0, {0})", obj.Id)
				sql.Append("							 where obj_class_id = 3)")
				sql.Append("		AND status in (0, 3) ")
				SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql.ToString)
			End If
		End If
	End Sub
	Public Shared Function AddTailToFileName(ByVal filename As String, ByVal tail As String) As String
		' IndexOf > 0 returns a name with no dot, or with only a leading dot, unchanged. The tail
		' goes before the last dot, so "report.v1.xml" with "_old" becomes "report.v1_old.xml".
		If filename.IndexOf("."c) > 0 Then
			Dim tempPath As String = filename
			Dim position As Integer = filename.LastIndexOf("."c)
			filename = tempPath.Substring(0, position) & tail & tempPath.Substring(position)
		End If
		Return filename
	End Function
	Public Shared Sub SendNotification(ByVal mail_obj As Obj, ByVal paramlist As XMLMailParams)
		If mail_obj Is Nothing Then
			Return
		End If

		Dim sender As String = getValueInChildObject(mail_obj, "sender")
		Dim senderAlias As String = getValueInChildObject(mail_obj, "alias")
		Dim receiver As String = getValueInChildObject(mail_obj, "receiver")
		Dim subject As String = getValueInChildObject(mail_obj, "subject")

		' The mail is skipped without error when sender or receiver is empty or fails
		' __IsMailAddress.
		If String.IsNullOrEmpty(sender) Or String.IsNullOrEmpty(receiver) Or Not Renmenex.Utility.CUUtility.__IsMailAddress(sender) _
			Or Not Renmenex.Utility.CUUtility.__IsMailAddress(receiver) Then
			Exit Sub
		End If

		Dim body As String = ""
		Dim msgPram As Obj = getSettingObject(mail_obj, "message")
		If msgPram Is Nothing Then
			body = ""
		ElseIf Not String.IsNullOrEmpty(msgPram.Properties("Value").LongValue) Then
			body = msgPram.Properties("Value").LongValue
		Else
			body = msgPram.Properties("Value").Value
		End If

		If Not paramlist Is Nothing Then
			' Each public field acts as a placeholder. For example, "[XMLImport_FileName]" is
			' replaced by that field's value, and unset fields replace to "".
			For Each info As System.Reflection.FieldInfo In GetType(XMLMailParams).GetFields()
				body = body.Replace("[" & info.Name & "]", info.GetValue(paramlist).ToString)
				subject = subject.Replace("[" & info.Name & "]", info.GetValue(paramlist).ToString)
			Next
		End If

		Dim message As New Renmenex.MessageHandler.SendMessage()
		message.Sender = sender
		message.SenderAlias = senderAlias
		message.Recipient = receiver
		message.HTML = True
		' Encoding happens after substitution, so placeholder values show as plain text in the
		' HTML body.
		message.Body = "<p style=""font-family:Verdana"">" + Utility.EncodeToHtml(body) + "</p>"
		message.Subject = subject
		message.Send()
	End Sub
	Public Shared Function GetFileName(ByVal path As String) As String
		Dim tmpName As String = ""
		Dim charArr As Char() = New Char() {"\"c, "/"c}
		' When there is no separator, LastIndexOfAny returns -1, so Substring(0) returns the whole
		' path. A trailing separator yields "".
		Dim lastChar As Integer = path.LastIndexOfAny(charArr)
		tmpName = path.Substring(lastChar + 1)

		Return tmpName
	End Function
	Public Shared Function MakeLanguageListStartWithDefault(ByVal LanguageList As Languages) As Integer()
		' Make new array with First Item = Default Language
		If LanguageList.Count > 0 Then
			' The upper bound Count gives Count+1 slots, room for the default plus every language,
			' and the ReDim trims the unused ones. Languages {1,2,3} with default 2 give {2,1,3},
			' a default missing from the list gives {d,1,2,3}, and an empty list gives only the
			' default.
			Dim newLanguageList(LanguageList.Count) As Integer
			' Get default language
			Dim defaultLanguageId As Integer = UtilCommon.GetDefaultLanguage()
			newLanguageList(0) = defaultLanguageId
			Dim index As Integer = 0
			For Each language As Language In LanguageList
				If language.Id <> defaultLanguageId Then
					index += 1

					newLanguageList(index) = language.Id
				End If
			Next
			ReDim Preserve newLanguageList(index)
			Return newLanguageList
		Else
			Dim result(0) As Integer
			result(0) = UtilCommon.GetDefaultLanguage()
			Return result
		End If
	End Function

#End Region

End Class

''' <summary>
''' SendNotification reads these field names through reflection, so renaming a field changes the
''' placeholder that mail templates must use.
''' </summary>
Public Class XMLMailParams
	Public XMLImport_FileName As String = ""
	Public XMLImport_DateImport As String = ""
	Public XMLImport_ReferencesUpdates As String = ""
	Public XMLImport_ReferencesInserted As String = ""
	Public XMLImport_Error As String = ""

	Public XMLExport_FileName As String = ""
	Public XMLExport_CreatedDate As String = ""
	Public XMLExport_Error As String = ""
End Class

Public Class Obj_LanguageCode
	Public obj As Obj
	Public languageCode As Integer
End Class
