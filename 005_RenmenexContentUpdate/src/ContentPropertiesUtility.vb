' Reads and writes content-property records, their settings, and the published-document and
' published-page tables by calling stored procedures and scalar SQL functions. Reads fill DTOs
' from SqlDataReader rows, and writes open a fresh connection per call and add named input
' parameters. Most methods catch every exception, log it through DevLog and return an empty or
' zero result, so callers see a failure only as missing data. SetDefaultPropertyValuesToDocument
' ties several pieces together: it may copy properties from a parent, then registers the file as a
' published document, then adjusts the name and date defaults. Several writes pass the user id
' from GetUndaContactId, which yields 0 when its lookup fails.
Imports System.Data.SqlClient
Imports Renmenex.Labelling
Imports System.Collections.Generic
Imports System.Linq

Public Class ContentPropertiesUtility
    ''' <summary>
    ''' Convenience overload that passes 0 for the selection-definition flag.
    ''' </summary>
    Public Shared Function GetContentProperties(clientId As Integer, objId As Integer, languageId As Integer) As ContentPropertiesDto
        Return GetContentProperties(clientId, objId, languageId, 0)
    End Function
    ''' <summary>
    ''' The current contact id is placed between the client id and the object id in the procedure
    ''' call.
    ''' </summary>
    Public Shared Function GetContentProperties(clientId As Integer, objId As Integer, languageId As Integer, isSelectionDef As Integer) As ContentPropertiesDto
        Dim ret As New ContentPropertiesDto()

        Dim rd As SqlDataReader = Nothing
        Try

            Dim sqlGetData As New Text.StringBuilder
            sqlGetData.AppendFormat("EXEC udsp_UNDA_Data_GetContent_Properties_Render {0}, {1}, {2}, {3}, 0, 0, 0, {4}", clientId, Identity.ContactId, objId, languageId, isSelectionDef)
            rd = Utility.getReader(sqlGetData.ToString())

            ' Each row overwrites the previous values, so the last row wins. With no rows the DTO
            ' keeps Id 0, which callers such as SetDefaultPropertyValuesToDocument treat as no
            ' record. A NULL in any column makes its Get call throw, and the DTO returned then
            ' holds only the fields set before it.
            While rd.Read()
                ret.Id = rd.GetInt32(rd.GetOrdinal("Id"))
                ret.ObjId = rd.GetInt32(rd.GetOrdinal("ObjId"))
                ret.Version = rd.GetInt32(rd.GetOrdinal("Version"))
                ret.ContentName = rd.GetString(rd.GetOrdinal("ContentName"))
                ret.ContentTitle = rd.GetString(rd.GetOrdinal("ContentTitle"))
                ret.DateContent = rd.GetDateTime(rd.GetOrdinal("DateContent"))
            End While

        Catch ex As Exception
            ' The error is logged with the object id and swallowed; the caller still receives ret
            ' as filled so far.
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[GetContentProperties]", "", "", "objId(" & objId.ToString() & ")" & ex.Message())
        Finally
            ' Closing in Finally releases the reader on both the success and the error path.
            If rd IsNot Nothing Then
                rd.Close()
            End If
        End Try

        Return ret
    End Function


    ''' <summary>
    ''' On any failure the entries read so far are returned, an empty dictionary at worst, never
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetContentSettings(clientId As Integer, contentPropertiesId As Integer) As Dictionary(Of String, String)
        Dim ret As New Dictionary(Of String, String)
        Dim rd As SqlDataReader = Nothing

        Try
            Dim sqlGetData As New Text.StringBuilder
            sqlGetData.AppendFormat("EXEC udsp_UNDA_Data_GetContentSettings {0}, {1}", clientId, contentPropertiesId)
            rd = Utility.getReader(sqlGetData.ToString())
            Dim itemKey As String
            Dim itemValue As String

            While rd.Read()
                itemKey = rd.GetString(rd.GetOrdinal("FieldKey"))
                itemValue = rd.GetString(rd.GetOrdinal("Value"))

                ' If the procedure returns the same FieldKey more than once, the first value read
                ' is kept and later ones are ignored. Keys differing only in case are stored as
                ' separate entries.
                If Not ret.ContainsKey(itemKey) Then
                    ret.Add(itemKey, itemValue)
                End If
            End While
        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[GetContentSettings]", "", "", ex.Message())
        Finally
            If rd IsNot Nothing Then
                rd.Close()
            End If
        End Try

        Return ret
    End Function


    ''' <summary>
    ''' Returns 0 without querying for a non-positive child id, and the default parentClassId of -1
    ''' is passed through unchanged to the SQL function. Exceptions are not caught here, so they
    ''' reach the caller.
    ''' </summary>
    Public Shared Function GetDirectParentObjIdHasContentPropertyValue(childObjId As Integer, languageId As Integer, Optional parentClassId As Integer = -1) As Integer
        If childObjId <= 0 Then
            Return 0
        End If

        Dim sql As String = [String].Format("SELECT dbo.udfn_GetDirectParentObjIdHasContentPropertyValue({0}, {1}, {2})", childObjId, languageId, parentClassId)
        Dim retValue As Object = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql)

        Return Convert.ToInt32(retValue)
    End Function

    ''' <summary>
    ''' Works only on saved files (positive Id, class CUClass.File) that already carry a
    ''' ContentPropertyId. When the file has no content-properties record yet, values are copied
    ''' from the nearest parent that has them. The file is then registered as a published document,
    ''' and finally its content name is set to the file name without extension if the two differ.
    ''' Any failure is logged, and the remaining steps are skipped.
    ''' </summary>
    Public Shared Sub SetDefaultPropertyValuesToDocument(file As File)
        If file Is Nothing OrElse file.Id <= 0 OrElse file.ClassId <> CUClass.File Then
            Exit Sub
        End If

        If file.ContentPropertyId <= 0 Then
            Exit Sub
        End If

        Try

            Dim contentProperty As ContentPropertiesDto = file.ContentProperties
            ' Id 0 means GetContentProperties found no row for this file, so values must be copied
            ' from a parent before the name check.
            If contentProperty Is Nothing OrElse contentProperty.Id <= 0 Then
                Dim directParentObjId As Integer = GetDirectParentObjIdHasContentPropertyValue(file.Id, file.LanguageCode)
                Dim parentObj As New Obj(directParentObjId)
                parentObj.LanguageCode = file.LanguageCode

                'copy ContentProperty values from parent(have same language)
                Dim copyPropCmd As New CopyContentPropertyCommand(0, Identity.ContactId, directParentObjId, file.Id, 9, 0, 0)
                copyPropCmd.SetAuthor = False
                copyPropCmd.SetType = True
                copyPropCmd.SetAccess = True
                copyPropCmd.SetDossiers = True
                copyPropCmd.SetOrigin = True
                copyPropCmd.SetProjects = True
                copyPropCmd.SetThemes = True
                copyPropCmd.SetCurrentContactAsAuthor = True
                copyPropCmd.SetCurrentContactAsOwner = True
                copyPropCmd.SourcePropertyBasicId = parentObj.ContentPropertyId
                ObjAdmin.CopyContentProperty(copyPropCmd)

                ' Taken again after the copy; if it still has no positive Id, the name update
                ' below is skipped.
                contentProperty = file.ContentProperties
            End If

            'add content into table [Data_Publish_ListDocument]
            SavePublishDocument(file)

            'update default value for ContentProperty
            Dim fi As New IO.FileInfo(file.Properties("filename").Value)
            ' GetFileNameWithoutExtension strips only the last extension, so "Report.v2.pdf"
            ' becomes "Report.v2".
            Dim fnWithoutExt As String = IO.Path.GetFileNameWithoutExtension(fi.Name)
            ' The comparison ignores case, so a content name "report.v2" is left alone for
            ' "Report.v2.pdf". Only a real difference triggers the update, which also sets
            ' DateContent to the current time.
            If contentProperty IsNot Nothing AndAlso contentProperty.Id > 0 AndAlso Not contentProperty.ContentName.Equals(fnWithoutExt, StringComparison.OrdinalIgnoreCase) Then
                Dim cmd As New SetDefaultValuesToObjContentCommand()
                cmd.Id = contentProperty.Id
                cmd.ContentName = fnWithoutExt
                cmd.DateContent = DateTime.Now
                SetDefaultValuesToObjContentProperties(cmd)
            End If
        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[SetDefaultPropertyValuesToDocument]", "", "", ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing for Nothing or Id 0, though a negative Id still runs. Every field of the
    ''' command is sent, so fields the caller left unset are passed with whatever default they hold.
    ''' The user id comes from Identity.ContactId directly rather than GetUndaContactId, and
    ''' exceptions are not caught here.
    ''' </summary>
    Public Shared Sub SetDefaultValuesToObjContentProperties(command As SetDefaultValuesToObjContentCommand)
        If command Is Nothing OrElse command.Id = 0 Then
            Exit Sub
        End If

        Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_UNDA_Set_DefaultValues_ObjContent_Properties")
            conn.Open()

            Utility.AddInputParameter(cmd, "@ObjContentPropertiesId", command.Id)
            Utility.AddInputParameter(cmd, "@LanguageId", command.LanguageId)
            Utility.AddInputParameter(cmd, "@DateContent", command.DateContent)
            Utility.AddInputParameter(cmd, "@DateAppointmentFrom", command.DateAppointmentFrom)
            Utility.AddInputParameter(cmd, "@DateAppointmentTo", command.DateAppointmentTo)
            Utility.AddInputParameter(cmd, "@ContentName", command.ContentName)
            Utility.AddInputParameter(cmd, "@ContentTitle", command.ContentTitle)
            Utility.AddInputParameter(cmd, "@UserId", Identity.ContactId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Uses the same guards as SetDefaultPropertyValuesToDocument. Sends the file together with the
    ''' id of its direct ObjectSet parent; UploadOrigin and Version are always 1, and FileDate is
    ''' the time of the call.
    ''' </summary>
    Public Shared Sub SavePublishDocument(file As File)
        If file Is Nothing OrElse file.Id <= 0 OrElse file.ClassId <> CUClass.File Then
            Exit Sub
        End If

        If file.ContentPropertyId <= 0 Then
            Exit Sub
        End If

        Try

            Dim undaContactId As Integer = ContentPropertiesUtility.GetUndaContactId(0)
            Dim objId_List As Integer = Utility.GetDirectParentId(file.Id, CUClass.ObjectSet)
            Dim fileSize As Integer = 0
            ' A missing or non-numeric Size leaves fileSize at 0 instead of failing.
            Integer.TryParse(file.Properties("Size").Value, fileSize)
            Dim usePdfBrowser As Boolean = UtilCommon.IsTrue(file.Properties("UsePDFBrowser").Value)

            Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
                Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_UNDA_Data_Save_Publish_ListDocument")
                conn.Open()

                Utility.AddInputParameter(cmd, "ClientId", 0)
                Utility.AddInputParameter(cmd, "ObjId_List", objId_List)
                Utility.AddInputParameter(cmd, "ObjId_Document", file.Id)
                Utility.AddInputParameter(cmd, "UploadOrigin", 1)
                Utility.AddInputParameter(cmd, "FileType", file.Properties("FileType").Value)
                Utility.AddInputParameter(cmd, "FileSize", fileSize)
                Utility.AddInputParameter(cmd, "FileDate", DateTime.Now)
                Utility.AddInputParameter(cmd, "Version", 1)
                Utility.AddInputParameter(cmd, "UsePdfBrowser", usePdfBrowser)
                Utility.AddInputParameter(cmd, "LanguageId", file.LanguageCode)
                Utility.AddInputParameter(cmd, "FileName", file.Properties("Filename").Value)
                Utility.AddInputParameter(cmd, "FilePath", file.PathInfo.Path)
                Utility.AddInputParameter(cmd, "Legend", file.Properties("Legend").Value)
                ' The user id is the value from GetUndaContactId, which is 0 if that lookup
                ' failed.
                Utility.AddInputParameter(cmd, "UserId", undaContactId)
                Utility.AddOutputParameter(cmd, "PublishListDocumentId", 0)

                cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[SavePublishDocument]", "", "", ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Reads at most one row. When nothing matches or the call fails, the caller gets a new, empty
    ''' ListDocumentDto rather than Nothing.
    ''' </summary>
    Public Shared Function GetPublishDocumentById(objId As Integer, languageId As Integer, Optional clientId As Integer = 0, Optional contactId As Integer = 0) As ListDocumentDto
        Dim ret As New ListDocumentDto()

        Try

            Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
                Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_UNDA_Data_Get_PublishListDocument_ByObjIdDocument")
                conn.Open()

                Utility.AddInputParameter(cmd, "ClientId", clientId)
                Utility.AddInputParameter(cmd, "ContactId", contactId)
                Utility.AddInputParameter(cmd, "ObjId_Document", objId)
                Utility.AddInputParameter(cmd, "LanguageId", languageId)

                Using rd As SqlDataReader = cmd.ExecuteReader()
                    If rd.Read() Then
                        With ret
                            .ListDocumentId = rd.GetInt32(rd.GetOrdinal("ListDocumentId"))
                            .ObjIdList = rd.GetInt32(rd.GetOrdinal("ObjIdList"))
                            .ObjIdDocument = rd.GetInt32(rd.GetOrdinal("ObjIdDocument"))
                            ' UploadOrigin is read with GetInt16, so the column must be smallint.
                            ' A different type or any NULL throws, and the error is logged,
                            ' leaving only the fields set before it.
                            .UploadOrigin = rd.GetInt16(rd.GetOrdinal("UploadOrigin"))
                            .FileType = rd.GetString(rd.GetOrdinal("FileType"))
                            .FileSize = rd.GetInt32(rd.GetOrdinal("FileSize"))
                            .FileDate = rd.GetDateTime(rd.GetOrdinal("FileDate"))
                            .Version = rd.GetInt32(rd.GetOrdinal("Version"))
                            .LanguageId = rd.GetInt32(rd.GetOrdinal("LanguageId"))
                            .FileName = rd.GetString(rd.GetOrdinal("FileName"))
                            .FilePath = rd.GetString(rd.GetOrdinal("FilePath"))
                            .Legend = rd.GetString(rd.GetOrdinal("Legend"))
                            .UsePdfBrowser = rd.GetBoolean(rd.GetOrdinal("UsePdfBrowser"))
                        End With
                    End If
                End Using

            End Using

        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[GetPublishDocumentById]", "", "", ex.Message())
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Runs only when the PDFBrowser setting is on and the file passes the same guards as
    ''' SavePublishDocument. It sends just the UsePdfBrowser flag, along with the file id and the id
    ''' of its direct ObjectSet parent.
    ''' </summary>
    Public Shared Sub UpdatePublishDocumentUsePdfBrowser(file As File)
        If Not UtilCommon.IsSettingTrue("PDFBrowser") OrElse file Is Nothing OrElse file.Id <= 0 OrElse file.ClassId <> CUClass.File Then
            Exit Sub
        End If

        If file.ContentPropertyId <= 0 Then
            Exit Sub
        End If

        Try

            Dim undaContactId As Integer = ContentPropertiesUtility.GetUndaContactId(0)
            Dim objId_List As Integer = Utility.GetDirectParentId(file.Id, CUClass.ObjectSet)
            Dim usePdfBrowser As Boolean = UtilCommon.IsTrue(file.Properties("UsePDFBrowser").Value)

            Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
                Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_UNDA_Data_Update_PublishListDocument_UsePdfBrowser")
                conn.Open()

                Utility.AddInputParameter(cmd, "ClientId", 0)
                Utility.AddInputParameter(cmd, "ObjId_List", objId_List)
                Utility.AddInputParameter(cmd, "ObjId_Document", file.Id)
                Utility.AddInputParameter(cmd, "UsePdfBrowser", usePdfBrowser)
                Utility.AddInputParameter(cmd, "UserId", undaContactId)
                cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[UpdatePublishDocumentUsePdfBrowser]", "", "", ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Reads the DocumentList_Desc_Name setting; there is no error handling here.
    ''' </summary>
    Public Shared Function GetDocumentListDescName() As String
        Return Utility.GetSettingValue("DocumentList_Desc_Name")
    End Function

    ''' <summary>
    ''' Looks up the id returned by udfn_CONT_GetDataContactIdByContactId for the current contact.
    ''' It returns 0 when the query or the conversion fails, including a NULL result, since
    ''' Convert.ToInt32 throws on DBNull.
    ''' </summary>
    Public Shared Function GetUndaContactId(clientId As Integer) As Integer
        Try
            Dim contactId As Integer = Identity.ContactId
            Dim sql As String = [String].Format("SELECT dbo.udfn_CONT_GetDataContactIdByContactId({0}, {1}, 0)", clientId, contactId)
            Dim retValue As Object = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql)

            Return Convert.ToInt32(retValue)

        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[GetUndaContactId]", "", "", ex.Message())
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Passes the id from GetUndaContactId as ContactId and a historyLogId of 0; failures are only
    ''' logged.
    ''' </summary>
    Public Shared Sub SavePublishListPageFilePath(clientId As Integer, objId As Integer, languageId As Integer, selectionDefinition As Integer)
        Try

            Dim undaContactId As Integer = GetUndaContactId(clientId)

            Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
                Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_UNDA_Save_Data_Publish_ListPage")
                conn.Open()

                Utility.AddInputParameter(cmd, "ClientId", clientId)
                Utility.AddInputParameter(cmd, "ContactId", undaContactId)
                Utility.AddInputParameter(cmd, "LanguageId", languageId)
                Utility.AddInputParameter(cmd, "ObjId", objId)
                Utility.AddInputParameter(cmd, "IsSelectionDefinition", selectionDefinition)
                Utility.AddInputParameter(cmd, "historyLogId", 0)

                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[SavePublishListPageFilePath]", "", "", ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Finds the page's content-title object through a SQL function and sets its Value property in
    ''' the given language. A non-positive id from the lookup leaves everything unchanged.
    ''' </summary>
    Public Shared Sub SaveCuContentTitle(clientId As Integer, pageObjId As Integer, languageId As Integer, contentName As String)
        Try

            Dim sqlGetContentTitleId As String = String.Format("SELECT dbo.udfn_CU_GetContentTitle_ObjId({0})", pageObjId)
            Dim result As Object = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sqlGetContentTitleId)
            Dim contentTitleId As Integer = Convert.ToInt32(result)

            If contentTitleId > 0 Then
                Dim contentTitle As New Obj(contentTitleId)
                contentTitle.LanguageCode = languageId
                contentTitle.Properties("Value").Value = contentName
            End If


        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[SaveCuContentTitle]", "", "", ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' contentTitle defaults to Nothing, which the Field overload below always passes.
    ''' </summary>
    Public Shared Sub SaveUndaContentTitle(clientId As Integer, objId As Integer, languageId As Integer, contentName As String, Optional contentTitle As String = Nothing)
        Try

            Dim undaContactId As Integer = GetUndaContactId(clientId)

            Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
                Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_UNDA_Save_Data_ObjContent_Title")
                conn.Open()

                Utility.AddInputParameter(cmd, "ClientId", clientId)
                Utility.AddInputParameter(cmd, "ObjId", objId)
                Utility.AddInputParameter(cmd, "LanguageId", languageId)
                Utility.AddInputParameter(cmd, "ContentName", contentName)
                Utility.AddInputParameter(cmd, "ContentTitle", contentTitle)
                Utility.AddInputParameter(cmd, "historyLogId", 0)
                Utility.AddInputParameter(cmd, "UserId", undaContactId)

                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[SaveUndaContentTitle]", "", "", ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on fields of class CUClass.Field named Seitentitel, compared ignoring case; the
    ''' nearest Page ancestor receives the field's value as its content name. A Nothing field throws
    ''' inside the Try and is only logged.
    ''' </summary>
    Public Shared Sub SaveUndaContentTitle(clientId As Integer, field As Field)
        Try

            If field.ClassId = CUClass.Field AndAlso field.ObjName.Equals("Seitentitel", StringComparison.OrdinalIgnoreCase) Then
                Dim page As Obj = Utility.GetNearestParent(field.Id, CUClass.Page)

                If page IsNot Nothing Then
                    ' The page takes the field's language before its LanguageCode is passed on, so
                    ' the title is saved for the language the field carries.
                    page.LanguageCode = field.LanguageCode
                    SaveUndaContentTitle(clientId, page.Id, page.LanguageCode, field.Value, Nothing)
                End If
            End If

        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[SaveUndaContentTitle] with Field", "", "", ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Takes no object id; only the client id from the CU setting is sent to the procedure. Errors
    ''' are logged and not rethrown.
    ''' </summary>
    Public Shared Sub DeletePublishedPagesWhenContentPropertyExpired()
        Try
            Dim clientId As Integer = Utility.GetClientIdFromCuSetting()
            Dim undaContactId As Integer = GetUndaContactId(clientId)

            Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
                Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_CU_Set_CUB_log_PublishedPages_ToDelete_ForExpiredPages")
                conn.Open()

                Utility.AddInputParameter(cmd, "ClientId", clientId)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[DeletePublishedPagesWhenExpired]", "", "", ex.Message())
        End Try
    End Sub


#Region "RELEASE DATE"
    ''' <summary>
    ''' Sends only the object id; errors are logged and not rethrown.
    ''' </summary>
    Public Shared Sub SetPlannedDateWhenContentPropertyExpired(objId As Integer)
        Try
            Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
                Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_CU_Set_Workflow_PlannedDate_ForExpiredPage")
                conn.Open()

                Utility.AddInputParameter(cmd, "ObjId", objId)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[SetPlannedDateWhenContentPropertyExpired]", "", "", ex.Message())
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Sends only the object id to the archive procedure; errors are logged and not rethrown.
    ''' </summary>
    Public Shared Sub ArchiveContentPropertyPage(objId As Integer)
        Try
            Dim clientId As Integer = Utility.GetClientIdFromCuSetting()
            Dim undaContactId As Integer = GetUndaContactId(clientId)

            Using conn As SqlConnection = New SqlConnection(Utility.ConnString)
                Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_UNDA_Data_Archive_ContentProperty")
                conn.Open()

                Utility.AddInputParameter(cmd, "ObjId", objId)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            DevLog.Write("Renmenex.ContentUpdate.ContentPropertiesUtility.cs.[ArchiveContentPropertyPage]", "", "", ex.Message())
        End Try
    End Sub

End Class
