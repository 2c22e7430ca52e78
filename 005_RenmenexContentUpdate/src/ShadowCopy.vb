' Keeps a copy of an entry inside a central list in step with its original, driven by a workflow
' task whose ObjId names the original and whose Value1 names the central list. OnStart looks up
' both the active and the deleted copy through GetShadowCopy. Depending on whether the task is
' checked, it then creates a copy, restores a deleted one, refreshes an existing one or removes
' it. Creating and restoring both end in UpdateShadowCopy, which pairs each child of the copy with
' a source child through its ShadowCopyReference property and copies fields, files, images, links
' and nested lists. The ID fields are shared state set in OnStart and read by every later step, so
' OnStart must run first.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.Contact

''' <summary>
''' Liefert eine ID eines Objektes auf einer Zentralen Liste das als Schattenkopie zum übergebenen Originalobjekt existiert.
''' Input:
''' ObId des Originaleintrages
''' Value1: (Int32) Objekt-ID der Zentralen Liste
''' </summary>
Public Class ShadowCopy
	Inherits ProcessBase

	''' <summary>
	''' Log-ID um uns durch den VB Code zu hangeln.
	''' </summary>
	Private mLogID As Integer

	''' <summary>
	''' ID der Zentralen Liste.
	''' </summary>
	Private mCentralListID As Integer

	''' <summary>
	''' ID des Originaleintrages.
	''' </summary>
	Private mCurrentEntryID As Integer

	''' <summary>
	''' ID des Schattenobjektes.
	''' </summary>
	Private mShadowEntryID As Integer

	''' <summary>
	''' ID der gelöschten Schattenkopie.
	''' </summary>
	Private mDeletedShadowEntryID As Integer

	Public Sub New()
	End Sub

	Public Overrides Sub OnStart()
		' Both IDs are stored before any lookup, because GetShadowCopy builds its SQL parameters
		' from mCentralListID and mCurrentEntryID.
		mCentralListID = Me.Task.Value1
		mCurrentEntryID = Me.Task.ObjId
		' Every later DevLog.Append call in this class writes under this log ID, so it has to be
		' set before the lookups.
		mLogID = DevLog.Write("ShadowCopy", "ShadowCopy.vb", "ShadowCopy", "")

		' Wir prüfen nun ob eine Schattenkopie vorhanden ist:
		mShadowEntryID = GetShadowCopy()
		' Both lookups run on every start, even when the task is unchecked, but the deleted ID is
		' used only when no active copy exists. A deleted copy whose ShadowCopyDeletable property
		' is empty, "0" or "false" comes back as 0, so the entry gets a brand-new copy instead of
		' a restore.
		mDeletedShadowEntryID = GetShadowCopy(True)

		' Checked with no active copy and no restorable one leads to a new copy. Checked with no
		' active copy but a restorable one leads to a restore. Checked with an active copy leads
		' to an update. Unchecked leads to removal, which does nothing when mShadowEntryID is 0.
		If Me.Task.Checked Then
			'	Schattenkopie neu anlegen.
			If mShadowEntryID = 0 Then
				'Revertir shadow copy
				If mDeletedShadowEntryID = 0 Then
					MakeShadowCopy()
				Else
					RevertShadowCopy()
				End If
			Else
				'Schattenkopie Updaten.
				UpdateShadowCopy()
			End If
		Else
			'	Schattenkopie löschen.
			RemoveShadowCopy()
		End If

	End Sub

	''' <summary>
	''' Gibt die ID einer aktiven Schattenkopie zurück. (Status <> 9)
	''' </summary>
	Private Function GetShadowCopy() As Integer
		Return GetShadowCopy(False)
	End Function
	''' <summary>
	''' Gibt die ID der aktiven oder, mit getDeleted, der gelöschten Schattenkopie zurück.
	''' </summary>
	Private Function GetShadowCopy(ByVal getDeleted As Boolean) As Integer
		' 0 means "not found"; OnStart and RemoveShadowCopy test for 0, so every path that misses
		' must leave this value untouched.
		Dim shadowID As Integer = 0
		Dim sql As String
		DevLog.Append(mLogID, "[START - GetShadowCopy()]")

		'	Schattenkopie ermitteln.
		sql = ""
		' First attempt: intersect the children of the central list with the children related to
		' the entry by a mode 8 relation. This variant excludes status 9 in both sets.
		If Not getDeleted Then
			sql = ";WITH CULIST_REL AS ( " & _
   "SELECT child_obj_id " & _
   "FROM OBJ_RELATIONS " & _
   "WHERE  parent_obj_id = @culist_id  AND [status]<> 9), " & _
  "SHADOW_REL AS ( " & _
   "SELECT child_obj_id " & _
   "FROM   OBJ_RELATIONS " & _
   "WHERE  parent_obj_id = @entry_id " & _
		 "AND mode = 8 AND [status]<> 9 ) " & _
  "SELECT TOP 1 CULIST_REL.child_obj_id FROM CULIST_REL " & _
  "INNER JOIN SHADOW_REL ON  SHADOW_REL.child_obj_id = CULIST_REL.child_obj_id"
		Else
			' The deleted variant requires status 9 on the entry's relation but accepts any status
			' on the list's relation.
			sql = ";WITH CULIST_REL AS ( " & _
   "SELECT child_obj_id " & _
   "FROM OBJ_RELATIONS " & _
   "WHERE  parent_obj_id = @culist_id), " & _
  "SHADOW_REL AS ( " & _
   "SELECT child_obj_id " & _
   "FROM   OBJ_RELATIONS " & _
   "WHERE  parent_obj_id = @entry_id " & _
		 "AND mode = 8 AND [status]= 9 ) " & _
  "SELECT TOP 1 CULIST_REL.child_obj_id FROM CULIST_REL " & _
  "INNER JOIN SHADOW_REL ON  SHADOW_REL.child_obj_id = CULIST_REL.child_obj_id"
		End If
		' An upper bound of 1 gives two slots, one for each parameter below.
		Dim sqlParam(1) As SqlParameter
		sqlParam(0) = New SqlParameter("@culist_id", mCentralListID)
		sqlParam(1) = New SqlParameter("@entry_id", mCurrentEntryID)
		' ExecuteScalar returns Nothing when the query yields no row; that sends control to the
		' fallback search in the Else branch.
		Dim shadowCopyId As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql, sqlParam)
		If Not shadowCopyId Is Nothing Then
			DevLog.Append(mLogID, String.Format("Shadow copy ID: {0}", shadowCopyId))
			shadowID = shadowCopyId
			If getDeleted Then
				Dim eliminado As New Obj(shadowID)
				Dim shadowCopyDeletable As String = eliminado.Properties("ShadowCopyDeletable").Value
				' A deleted copy is reported only when ShadowCopyDeletable holds something other
				' than empty, "0" or any casing of "false". For example, "1" or "True" keeps the
				' ID so RevertShadowCopy can run.
				If String.IsNullOrEmpty(shadowCopyDeletable) Or shadowCopyDeletable = "0" Or shadowCopyDeletable.Equals("false", StringComparison.OrdinalIgnoreCase) Then
					shadowID = 0
				End If
			End If

		Else
			' Fallback when the central-list intersection finds nothing: read the entry's mode 8,
			' type 3 relations directly, then pick the copy by its Archive property.
			Dim sqlParam2(0) As SqlParameter
			sqlParam2(0) = New SqlParameter("@entry_id", mCurrentEntryID)

			If Not getDeleted Then

				' The active variant also joins OBJ and keeps only relations whose parent object
				' has obj_class_id 7.
				sql = ";WITH child AS ( " & _
 "SELECT child_obj_id " & _
 "FROM   OBJ_RELATIONS " & _
 "WHERE  parent_obj_id = @entry_id " & _
		   "       AND mode = 8 AND TYPE = 3  AND [status]<>9 ) " & _
"SELECT top 1 OBJ_RELATIONS.child_obj_id, status " & _
"FROM   OBJ_RELATIONS " & _
	 "       INNER JOIN OBJ " & _
		  "            ON  dbo.OBJ.obj_id = OBJ_RELATIONS.parent_obj_id " & _
	 "            INNER JOIN child " & _
		  "ON OBJ_RELATIONS.child_obj_id = child.child_obj_id " & _
"WHERE  obj.obj_class_id = 7  AND [status]<>9 "
			Else
				' The deleted variant drops the class filter and keeps relations to the same
				' children that carry status 9.
				sql = ";WITH child AS ( " & _
 "SELECT child_obj_id " & _
 "FROM   OBJ_RELATIONS " & _
 "WHERE  parent_obj_id = @entry_id " & _
		   "       AND mode = 8 AND TYPE = 3 ) " & _
"SELECT top 1 OBJ_RELATIONS.child_obj_id " & _
"FROM   OBJ_RELATIONS " & _
	 "            INNER JOIN child " & _
		  "ON OBJ_RELATIONS.child_obj_id = child.child_obj_id " & _
"WHERE   [status]=9 "
			End If

			' Both fallback queries use TOP 1, so the loop below examines at most one candidate
			' row.
			Dim ds As New DataSet()
			ds = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.Text, sql, sqlParam2)
			If ds.Tables.Count > 0 Then
				For Each row As DataRow In ds.Tables(0).Rows
					Dim objChild As New Obj(Int32.Parse(row("child_obj_id").ToString()))
					' Removes every case-sensitive match of "archive", digits and "from" from the
					' Archive value, then compares what remains with the list ID. With list 42,
					' "archive7from42" leaves "42" and matches, while "archive7from43" leaves "43"
					' and does not.
					Dim regex As New Text.RegularExpressions.Regex("archive[0-9]+from")
					Dim archiveFrom As String = regex.Replace(objChild.Properties("Archive").Value, "")
					If archiveFrom = mCentralListID.ToString() Then
						shadowID = objChild.Id
						Exit For
					End If

				Next
			End If

		End If
		DevLog.Append(mLogID, "[END - GetShadowCopy()]")
		' Assigning to the function name sets the return value.
		GetShadowCopy = shadowID
	End Function

	''' <summary>
	''' Kopiert Schattenobjekt. Wird aufgerufen wenn Schattenkopie noch nicht existiert.
	''' </summary>
	Private Sub MakeShadowCopy()
		DevLog.Append(mLogID, "[START - MakeShadowCopy( )]")

		Try

			Dim objSet As New ObjectSet
			objSet.Id = mCentralListID
			' New entry is added on top of the list. No sorting required.
			Dim shadowObj As Container = objSet.AddEntry()
			' Adds a new entry to the central list and links it to the original with an inheriting
			' ShadowCopy relation.
			ObjAdmin.InsertRelation(mCurrentEntryID, shadowObj.Id, RelationMode.ShadowCopy, RelationType.Inheriting)
			' Must be set before UpdateShadowCopy, which loads the shadow object from this field.
			mShadowEntryID = shadowObj.Id

			UpdateShadowCopy()

		Catch ex As Exception

			' Exceptions are logged and swallowed, and steps already done are not undone. If
			' AddEntry succeeded before the failure, the added entry stays in the list.
			DevLog.Append(mLogID, "ShadowCopy.MakeShadowCopy error: " & ex.Message)

		End Try
		DevLog.Append(mLogID, "[END - MakeShadowCopy()]")

	End Sub

	Private Sub RevertShadowCopy()
		DevLog.Append(mLogID, "[START - RevertShadowCopy( )]")

		Try
			' Sets every status 9 relation whose child is the deleted copy back to status 1. This
			' covers both the list's relation and the entry's relation, so the next
			' GetShadowCopy() finds the copy as active.
			Dim sql As String = "UPDATE OBJ_RELATIONS SET " & _
			   "   [STATUS] = 1 " & _
			   "WHERE  [status] = 9 " & _
				  "AND child_obj_id=@child_obj_id "

			Dim sqlParam(0) As SqlParameter
			sqlParam(0) = New SqlParameter("@child_obj_id", mDeletedShadowEntryID)
			SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, sqlParam)

			' Must follow the UPDATE so that UpdateShadowCopy writes into the restored object
			' rather than a stale ID.
			mShadowEntryID = mDeletedShadowEntryID
			UpdateShadowCopy()

		Catch ex As Exception

			DevLog.Append(mLogID, "ShadowCopy.RevertShadowCopy error: " & ex.Message)

		End Try
		DevLog.Append(mLogID, "[END - MakeShadowCopy()]")

	End Sub


	''' <summary>
	''' Löscht Schattenobjekt, nur wenn vorhanden.
	''' </summary>
	Private Sub RemoveShadowCopy()

		DevLog.Append(mLogID, "[START - RemoveShadowCopy()]")

		Try

			' With no active copy found in OnStart, this method only writes its start and end log
			' lines.
			If mShadowEntryID > 0 Then

				DevLog.Append(mLogID, "Shadow object: " & mShadowEntryID.ToString())

				Dim shadowObj As Container = New Container(mShadowEntryID)
				ObjAdmin.DeleteShadowObjects(shadowObj, False)
				Utility.ChangeAllStatusToModified(shadowObj)

			End If

		Catch ex As Exception

			DevLog.Append(mLogID, "ShadowCopy.RemoveShadowCopy error: " & ex.Message)

		End Try

		DevLog.Append(mLogID, "[END - RemoveShadowCopy()]")

	End Sub

	''' <summary>
	''' Subroutine um das Schattenobjekt zu aktualisieren.
	''' </summary>
	Private Sub UpdateShadowCopy()

		DevLog.Append(mLogID, "[START - UpdateShadowCopy()]")

		Try

			' Both objects are reloaded by ID. copyFields, copyFiles, copyImages and copyLinks
			' catch errors per item, so one bad item does not stop the rest. An error thrown
			' inside copyCUList reaches this handler and skips the two bookkeeping calls after it.
			Dim currentEntry As New Obj(mCurrentEntryID)
			Dim shadowEntry As New Obj(mShadowEntryID)

			copyFields(currentEntry, shadowEntry)
			copyFiles(currentEntry, shadowEntry)
			copyImages(currentEntry, shadowEntry)
			copyLinks(currentEntry, shadowEntry)
			copyCUList(currentEntry, shadowEntry)
			' Last-modified info and modified status are written only after all copy steps have
			' finished.
			ObjAdmin.UpdateLastModifyInformation(shadowEntry)
			Utility.ChangeAllStatusToModified(shadowEntry)
		Catch ex As Exception

			DevLog.Append(mLogID, "ShadowCopy.UpdateShadowCopy error: " & ex.Message)

		End Try

		DevLog.Append(mLogID, "[END - UpdateShadowCopy()]")


	End Sub

	''' <summary>
	''' Kopiert die Fields.
	''' </summary>
	''' <param name="source">Quellobjekt aus den die Werte gelesen werden.</param>
	''' <param name="target">Zielobjekt in das die Werte geschrieben werden.</param>
	Private Sub copyFields(ByVal source As Obj, ByVal target As Obj)

		DevLog.Append(mLogID, "copyFields: " & target.Objects.Count)
		Dim reference As String

		' Walks the shadow's children, not the source's. Only children with a non-empty
		' ShadowCopyReference are filled, and that reference names the source child to read from.
		For Each field As Obj In target.Objects
			Try
				If field.Properties("ShadowCopyReference").Value <> "" Then
					reference = field.Properties("ShadowCopyReference").Value
					' A leading "CUEntry." (8 characters) is dropped; for example, "CUEntry.Title"
					' becomes "Title", which then indexes source.Objects by name.
					If reference.StartsWith("CUEntry.", StringComparison.OrdinalIgnoreCase) Then
						reference = reference.Remove(0, 8)
					End If
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), field, "Value")
					'textpossible
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), field, "HTMLTextPossible")
					'Links
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), field, "FileLinkSet")
					' For field-class sources with FileLinkSet "1", the source's single object set
					' is copied under the target field only while the target has none. Repeated
					' updates therefore do not add it twice. The WYSIWYG content is refreshed in
					' either case.
					If source.Objects(reference).ClassId = CUClass.Field And source.Objects(reference).Properties("FileLinkSet").Value = "1" Then
						If source.Objects(reference).ObjectSets.Count = 1 AndAlso field.ObjectSets.Count < 1 Then
							source.Objects(reference).ObjectSets(1).Copy(field.Id)
						End If
						UtilWysiwyg.UpdateWysiwygContent(field)
					End If
				End If
			Catch ex As Exception

				' The error is logged under the target's name, and the loop moves on to the next
				' field.
				DevLog.Append(mLogID, String.Format("[{0}] Error message: {1}", field.ObjName, ex.Message))

			End Try
		Next

	End Sub

	''' <summary>
	''' Kopiert die Files.
	''' </summary>
	''' <param name="source">Quellobjekt aus den die Werte gelesen werden.</param>
	''' <param name="target">Zielobjekt in das die Werte geschrieben werden.</param>
	Private Sub copyFiles(ByVal source As Obj, ByVal target As Obj)

		DevLog.Append(mLogID, "copyFiles: " & target.Files.Count)
		Dim reference As String

		For Each targetFile As File In target.Files
			Try
				If targetFile.Properties("ShadowCopyReference").Value <> "" Then
					reference = targetFile.Properties("ShadowCopyReference").Value
					If reference.StartsWith("CUEntry.", StringComparison.OrdinalIgnoreCase) Then
						reference = reference.Remove(0, 8)
					End If
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetFile, "Filename")
					' Path and TemplatePath are copied only when the target's value is empty, so a
					' location already on the shadow is kept. The remaining metadata is
					' overwritten on every update.
					If String.IsNullOrEmpty(targetFile.Properties("Path").Value) Then
						ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetFile, "Path")
					End If
					If String.IsNullOrEmpty(targetFile.Properties("TemplatePath").Value) Then
						ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetFile, "TemplatePath")
					End If

					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetFile, "Legend")
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetFile, "FileType")
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetFile, "Size")
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetFile, "Date")
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetFile, "Author")
					Dim originalFile As File = source.Files(reference)
					' The physical file is overwritten only when TestPhysicFile reports that the
					' source exists and the target is missing or differs in write time.
					If TestPhysicFile(originalFile.PathInfo.LocalPath, targetFile.PathInfo.LocalPath) Then

						IO.File.Copy(originalFile.PathInfo.LocalPath, targetFile.PathInfo.LocalPath, True)
					End If
				End If

			Catch ex As Exception

				DevLog.Append(mLogID, String.Format("[{0}] Error message: {1}", targetFile.ObjName, ex.Message))

			End Try
		Next

	End Sub

	''' <summary>
	''' Kopiert die Bilder.
	''' </summary>
	''' <param name="source">Quellobjekt aus den die Werte gelesen werden.</param>
	''' <param name="target">Zielobjekt in das die Werte geschrieben werden.</param>
	Private Sub copyImages(ByVal source As Obj, ByVal target As Obj)

		DevLog.Append(mLogID, "copyImages: " & target.Images.Count)
		Dim reference As String

		For Each targetImage As Image In target.Images
			Try
				If targetImage.Properties("ShadowCopyReference").Value <> "" Then
					reference = targetImage.Properties("ShadowCopyReference").Value
					If reference.StartsWith("CUEntry.", StringComparison.OrdinalIgnoreCase) Then
						reference = reference.Remove(0, 8)
					End If
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetImage, "Filename")
					If String.IsNullOrEmpty(targetImage.Properties("Path").Value) Then
						ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetImage, "Path")
					End If
					If String.IsNullOrEmpty(targetImage.Properties("TemplatePath").Value) Then
						ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetImage, "TemplatePath")
					End If
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetImage, "Legend")
					Dim originalImage As Image = source.Images(reference)
					If TestPhysicFile(originalImage.PathInfo.LocalPath, targetImage.PathInfo.LocalPath) Then

						IO.File.Copy(originalImage.PathInfo.LocalPath, targetImage.PathInfo.LocalPath, True)

					End If
					' ProcessImage runs for every referenced image, even when no physical copy was
					' made.
					targetImage.ProcessImage()
				End If
			Catch ex As Exception

				DevLog.Append(mLogID, String.Format("[{0}] Error message: {1}", targetImage.ObjName, ex.Message))

			End Try
		Next

	End Sub

	''' <summary>
	''' Kopiert die Links.
	''' </summary>
	''' <param name="source">Quellobjekt aus den die Werte gelesen werden.</param>
	''' <param name="target">Zielobjekt in das die Werte geschrieben werden.</param>
	Private Sub copyLinks(ByVal source As Obj, ByVal target As Obj)

		DevLog.Append(mLogID, "copylink: " & target.Links.Count)
		Dim reference As String

		For Each targetLink As Link In target.Links
			Try
				If targetLink.Properties("ShadowCopyReference").Value <> "" Then
					reference = targetLink.Properties("ShadowCopyReference").Value
					If reference.StartsWith("CUEntry.", StringComparison.OrdinalIgnoreCase) Then
						reference = reference.Remove(0, 8)
					End If
					' Links get only their Target, Intern and Description properties copied; there
					' is no physical file behind them here.
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetLink, "Target")
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetLink, "Intern")
					ObjAdmin.CopyPropertyForShadowObject(source.Objects(reference), targetLink, "Description")
				End If
			Catch ex As Exception

				DevLog.Append(mLogID, String.Format("[{0}] Error message: {1}", targetLink.ObjName, ex.Message))

			End Try
		Next
	End Sub

	''' <summary>
	''' Kopiert die Objektinhalte der Zentralen Liste, wie z.B. Einträge.
	''' </summary>
	''' <param name="source">Quellobjekt aus den die Werte gelesen werden.</param>
	''' <param name="target">Zielobjekt in das die Werte geschrieben werden.</param>
	Private Sub copyCUList(ByVal source As Obj, ByVal target As Obj)

		DevLog.Append(mLogID, "[START - copyCUList()]")
		DevLog.Append(mLogID, "copyCUList: " & target.ObjectSets.Count)

		Dim reference As String
		Dim names() As String
		For Each objset As ObjectSet In target.ObjectSets
			' Unlike the other copy steps, this loop has no non-empty check and no per-item Try,
			' so any error here propagates to UpdateShadowCopy's handler.
			reference = objset.Properties("ShadowCopyReference").Value
			If reference.StartsWith("CUEntry.", StringComparison.OrdinalIgnoreCase) Then
				reference = reference.Remove(0, 8)
			End If
			' Only references with exactly three dot-separated parts are handled. For
			' "CUEntry.Gallery.Items.Picture", the first part, Gallery, picks the source object
			' set, and the third, Picture, picks the child inside each source container.
			' References of any other shape leave the set as it is.
			names = reference.Split(".".ToCharArray)
			If names.Length = 3 Then
				' Container löschen, wenn vorhanden.
				For Each entry As Container In objset.Containers
					' Existing entries are deleted first, so the list is rebuilt from the source
					' on each update instead of merged.
					entry.Delete()
				Next

				' Liste kopieren und sortieren.
				copyListDetails(objset, source.ObjectSets(names(0)), names)
			End If
		Next
		DevLog.Append(mLogID, "[END - copyCUList()]")

	End Sub

	''' <summary>
	''' Kopiert die Listen.
	''' </summary>
	''' <param name="target">Zielobjekt in das die Werte geschrieben werden.</param>
	''' <param name="source">Quellobjekt aus den die Werte gelesen werden.</param>
	''' <param name="names">Namen mit der Objektreferenz.</param>
	Private Sub copyListDetails(ByVal target As ObjectSet, ByVal source As ObjectSet, ByVal names() As String)

		Dim listName As String = names(1)
		Dim childName As String = names(2)

		' One target entry is appended per source container, in source order. The new entry's
		' first object (index 1) is filled from the source child named by names(2).
		For Each sourceContainer As Container In source.Containers
			Dim newContainer As Container = target.AddEntry()
			' As in copyFiles, Path and TemplatePath are copied only when empty, while Filename
			' and Value are always copied.
			If String.IsNullOrEmpty(newContainer.Objects(1).Properties("TemplatePath").Value) Then
				ObjAdmin.CopyPropertyForShadowObject(sourceContainer.Objects(childName), newContainer.Objects(1), "TemplatePath")
			End If
			If String.IsNullOrEmpty(newContainer.Objects(1).Properties("Path").Value) Then
				ObjAdmin.CopyPropertyForShadowObject(sourceContainer.Objects(childName), newContainer.Objects(1), "Path")
			End If
			ObjAdmin.CopyPropertyForShadowObject(sourceContainer.Objects(childName), newContainer.Objects(1), "Filename")
			ObjAdmin.CopyPropertyForShadowObject(sourceContainer.Objects(childName), newContainer.Objects(1), "Value")
			' The physical copy depends on the new object's class. Images are copied and then
			' processed only when a copy happened. Files are only copied. Other classes receive
			' properties only.
			If newContainer.Objects(1).ClassId = CUClass.Image Then
				' Bild-Klasse.
				Dim originalImage As Image = sourceContainer.Images(childName)
				If TestPhysicFile(originalImage.PathInfo.LocalPath, newContainer.Images(1).PathInfo.LocalPath) Then
					IO.File.Copy(originalImage.PathInfo.LocalPath, newContainer.Images(1).PathInfo.LocalPath, True)
					newContainer.Images(1).ProcessImage()
				End If
			ElseIf newContainer.Objects(1).ClassId = CUClass.File Then
				' File-Klasse.
				Dim originalFile As File = sourceContainer.Files(childName)

				If TestPhysicFile(originalFile.PathInfo.LocalPath, newContainer.Files(1).PathInfo.LocalPath) Then

					IO.File.Copy(originalFile.PathInfo.LocalPath, newContainer.Files(1).PathInfo.LocalPath, True)
				End If
			End If

		Next

	End Sub

	''' <summary>
	''' Returns True when src exists and dest is missing. It also returns True when dest exists with
	''' a different last-write time at a different full path. It returns False when src is missing.
	''' </summary>
	Private Function TestPhysicFile(ByVal src As String, ByVal dest As String) As Boolean
		Dim sFile As IO.FileInfo
		Dim dFile As IO.FileInfo
		Dim result As Boolean

		sFile = New IO.FileInfo(src)
		dFile = New IO.FileInfo(dest)

		If sFile.Exists Then
			If dFile.Exists Then
				' Any difference counts, whether newer or older. For example, a stale copy with an
				' older time returns True, while equal times return False.
				result = (DateTime.Compare(sFile.LastWriteTime, dFile.LastWriteTime) <> 0)
				' Prevents copying a file onto itself when both paths resolve to the same file.
				result = result And sFile.FullName <> dFile.FullName
			Else
				result = True
			End If
		Else
			result = False

		End If
		Return result

	End Function

	Public Overrides Sub RenderEditorHtml(writer As System.Web.UI.HtmlTextWriter)
		' Rendering is left entirely to the base class.
		MyBase.RenderEditorHtml(writer)
	End Sub
End Class
