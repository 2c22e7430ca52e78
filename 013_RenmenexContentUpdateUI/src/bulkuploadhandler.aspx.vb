Imports Renmenex.ContentUpdate.UI.EditorControls

''' <summary>
''' Page that receives multipart uploads and adds one new entry to the list named by "listid" for
''' each accepted file. In "mode" 1 the files are stored as images on disk; otherwise they are
''' stored as files, either in a database or on disk. Each accepted upload is also recorded in a
''' CubImage or CubFile record.
''' </summary>
Public Class bulkuploadhandler
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The trailing comma lets IsExcludedExtension match the last entry, "wsh", with the same
        ' ",ext," pattern as every other entry.
        Dim strExceptions As String = "asa,asax,ascx,ashx,asmx,asp,aspx,axd,ade,adp,bas,bat,cer,chm,cfm,cmd,com,config,cpl,crt,cshtml,exe,hlp,hta,inf,ins,isp,js,jse,jsp,lnk,mda,mde,mdz,msc,msi,msp,mst,pcd,php,php3,pif,reg,scr,sct,shs,shtml,stm,svc,url,vb,vbe,vbhtml,vbs,wsc,wsf,wsh,"
        Dim CUObj As New Renmenex.ContentUpdate.ObjectSet
        Dim util As New UtilityUI
        Dim strUserID As String

        ' A missing or non-numeric "lang" makes Integer.Parse throw, so no file is processed.
        CUObj.LanguageCode = Integer.Parse(Request.QueryString("lang"))
        CUObj.Load(Request.QueryString("listid"))

        ' The current contact id is stored as LastUser on every record created below.
        strUserID = CStr(Identity.ContactId)


        Dim counter As Integer

        If Request.QueryString("mode") = "1" Then
            For counter = 0 To Request.Files.Count - 1
                ' Images(1) of the new entry is read below, so uploads are accepted only when the
                ' list's master has images and the extension is not blocked.
                If CUObj.GetMaster.Images.Count > 0 AndAlso Not IsExcludedExtension(strExceptions, Request.Files(counter).FileName) Then
                    Dim CUListEntry As Container = CUObj.AddEntry(CUObj.Id)
                    Dim CuFilename As String = Utility.ReplaceCharacter(Request.Files(counter).FileName, False)
                    Dim CuFileExt As String = System.IO.Path.GetExtension(Request.Files(counter).FileName)
                    Dim CumasterTemplatePath
                    CumasterTemplatePath = CUListEntry.Images(1).Properties("templatepath").Value
                    Dim Cupath As String = CUListEntry.Images(1).Properties("templatepath").Value + CuFilename
                    Cupath = Server.MapPath(Cupath)
                    Dim Cufile As New IO.FileInfo(Cupath)
                    Dim Cufilecounter As Integer = 0
                    ' A free name is found by inserting a counter before the extension: a.jpg,
                    ' then a0.jpg, a01.jpg, a02.jpg and so on. Cufile is rebuilt on each pass, so
                    ' after the loop it points at the unused path.
                    While Cufile.Exists
                        If Cufilecounter > 1 Then
                            Cupath = Cupath.Replace(Cufilecounter - 1 & CuFileExt, "") + Cufilecounter & CuFileExt
                        Else
                            Cupath = Cupath.Replace(CuFileExt, "") + Cufilecounter & CuFileExt
                        End If
                        Cufilecounter = Cufilecounter + 1
                        Cufile = New IO.FileInfo(Cupath)
                    End While

                    Request.Files(counter).SaveAs(Cupath)
                    ' The entry and the CubImage record both take the final, possibly renumbered,
                    ' name from Cufile.
                    CUListEntry.Images(1).FileName = Cufile.Name

                    CUListEntry.ParentRelations(1).Status = RelationStatus.None
                    CUListEntry.ChildRelations(1).Status = RelationStatus.None

                    Dim CUImage As New CubImage
                    CUImage.Path = CUListEntry.Images(1).Properties("path").Value
                    CUImage.TemplatePath = CumasterTemplatePath
                    CUImage.FileName = Cufile.Name
                    CUImage.ReferFileName = Cufile.Name
                    CUImage.Description = String.Empty
                    CUImage.SizeHistory = String.Empty
                    ' Size in kilobytes to two places: 12,346 bytes gives 12.35.
                    CUImage.FileSize = Math.Round(Request.Files(counter).ContentLength / 1000D, 2)
                    CUImage.FileType = Cufile.Extension
                    CUImage.Disabled = False
                    CUImage.Inused = False
                    CUImage.Hide = False
                    CUImage.LastUser = strUserID
                    CUImage.Created = DateTime.Now
                    CUImage.Modified = DateTime.Now
                    CUImage.Insert()

                End If
            Next
        Else
            For counter = 0 To Request.Files.Count - 1
                ' Here the master's file count is checked before the extension test, and Files(1)
                ' of the new entry is used below.
                If CUObj.GetMaster.Files.Count > 0 Then

                    Dim uploadfile As System.Web.HttpPostedFile = Request.Files(counter)
                    ' The browser-supplied content type is kept except for the four extensions
                    ' mapped in the database branch.
                    Dim strFileType As String = uploadfile.ContentType
                    Dim strFileExtension As String = System.IO.Path.GetExtension(uploadfile.FileName)

                    If Not IsExcludedExtension(strExceptions, uploadfile.FileName) Then
                        Dim CUListEntry As Container = CUObj.AddEntry(CUObj.Id)
                        Dim CUfileList As File = CUListEntry.Files(1)
                        Dim strPhysicalPath As String = Server.MapPath(CUfileList.Properties("templatepath").Value)
                        Dim intFileSize As Integer
                        Dim strFileName As String
                        CUListEntry.ParentRelations(1).Status = RelationStatus.None
                        CUListEntry.ChildRelations(1).Status = RelationStatus.None

                        intFileSize = uploadfile.ContentLength
                        strFileName = uploadfile.FileName
                        strFileName = Utility.ReplaceCharacter(strFileName, False)

                        Dim cur_FileName As String = CUfileList.Properties("templatepath").Value
                        Dim cufilecounter As Integer = 1
                        Dim cuIntReturnID As Integer = 0


                        ' Database storage checks name clashes against DBFile records; disk
                        ' storage checks the physical template folder.
                        If (CUfileList.FileStore = FileStoreStatus.Database) Then
                            ' Renumbering starts at 1 here: a.pdf, then a1.pdf, a2.pdf, a3.pdf.
                            Do While DBFile.Exists(strFileName, cur_FileName)
                                If cufilecounter > 1 Then
                                    strFileName = strFileName.Replace(cufilecounter - 1 & strFileExtension, "") + cufilecounter & strFileExtension
                                Else
                                    strFileName = strFileName.Replace(strFileExtension, "") + cufilecounter & strFileExtension
                                End If
                                cufilecounter = cufilecounter + 1
                            Loop

                            Dim cuFile As New DBFile

                            ' The comparison is case-sensitive, so ".DOC" keeps the browser's
                            ' content type.
                            If (strFileExtension = ".doc") Then
                                strFileType = "application/msword"
                            ElseIf (strFileExtension = ".xls") Then
                                strFileType = "application/vnd.ms-excel"
                            ElseIf (strFileExtension = ".pdf") Then
                                strFileType = "application/pdf"
                            ElseIf (strFileExtension = ".ppt") Then
                                strFileType = "application/vnd.ms-powerpoint"
                            Else
                                strFileType = strFileType
                            End If

                            ' The buffer is exactly ContentLength bytes; an empty upload gives an
                            ' empty array.
                            Dim buffer() As Byte = New Byte(intFileSize - 1) {}

                            cuFile.Filename = strFileName
                            cuFile.Path = cur_FileName
                            cuFile.Filetype = strFileExtension.Replace(".", "").Trim()
                            cuFile.Size = intFileSize
                            cuFile.Counter = 0
                            cuFile.ContentType = strFileType
                            cuFile.CreationDate = DateTime.Now

                            Try
                                uploadfile.InputStream.Read(buffer, 0, intFileSize)
                                cuFile.File = buffer
                                cuFile.Save()

                                cuFile.Search()

                                ' This id links the CubFile record below to the stored database
                                ' row; for disk storage it stays 0.
                                cuIntReturnID = cuFile.ID
                                CUfileList.Properties("Date").Value = cuFile.CreationDate.ToString()

                            Catch ex As Exception
                                Throw
                            End Try


                        Else
                            Do While IO.File.Exists(strPhysicalPath + strFileName)
                                If cufilecounter > 1 Then
                                    strFileName = strFileName.Replace(cufilecounter - 1 & strFileExtension, "") + cufilecounter & strFileExtension
                                Else

                                    strFileName = strFileName.Replace(strFileExtension, "") + cufilecounter & strFileExtension
                                End If
                                cufilecounter = cufilecounter + 1
                            Loop
                            CUfileList.FileName = strFileName
                            ' FileName is assigned before PathInfo.LocalPath is read, so the save
                            ' target is the renumbered name.
                            uploadfile.SaveAs(CUfileList.PathInfo.LocalPath)

                            Dim downloadFileInfo As DetailFileInfo.CFileInfo
                            ' Author and date are read back from the saved file, so this must
                            ' follow SaveAs.
                            downloadFileInfo = New DetailFileInfo.CFileInfo(CUfileList.PathInfo.LocalPath)
                            CUfileList.Properties("Author").Value = UtilFile.CleanUpFileAuthor(downloadFileInfo.FileAuthor)
                            CUfileList.Properties("Date").Value = downloadFileInfo.FileModificationDate
                        End If


                        ' Tags the entry with the "bulkid" query value so all entries from one
                        ' bulk upload share it.
                        CUListEntry.Properties("bulkid").Value = Request.QueryString("bulkid")

                        ' Stored as a whole number of kilobytes using CInt rounding, unlike the
                        ' two-decimal CubFile size below.
                        CUfileList.Properties("size").Value = CInt(intFileSize / 1000)
                        CUfileList.Properties("filetype").Value = strFileExtension.Replace(".", "")


                        CUfileList.FileName = strFileName
                        ' A creation workflow is started only when the entry's "create" event has
                        ' one configured (id above 0).
                        If CUListEntry.Events("create").Workflow.Id > 0 Then
                            CUListEntry.Events("create").Workflow.Start()
                        End If

                        'ADD file Information to CUBFile and CUBFile Object table
                        Dim CUFile1 As New CubFile
                        CUFile1.Path = CUfileList.Properties("path").Value
                        CUFile1.TemplatePath = CUfileList.Properties("templatepath").Value
                        CUFile1.Hide = False
                        CUFile1.FileName = strFileName
                        CUFile1.ReferFileName = strFileName
                        CUFile1.Disabled = False
                        CUFile1.Inused = False
                        CUFile1.FileSize = Math.Round(intFileSize / 1000D, 2)
                        CUFile1.LastUser = strUserID
                        CUFile1.Created = DateTime.Now
                        CUFile1.Modified = DateTime.Now
                        CUFile1.FileType = strFileExtension
                        CUFile1.Fk_DocumentStore_id = cuIntReturnID
                        CUFile1.Insert()

                        Dim CuFileObject As New CubFileObject()
                        ' Links the new CubFile record to this list file object, its language and
                        ' its web, so UpdateUsageCount can run afterwards.
                        CuFileObject.Insert(CUFile1.FileID, CUfileList.Id, CUfileList.LanguageCode, CUfileList.Web.ClassId, CUfileList.Web.Id, CUFile1.LastUser)

                        CUFile1.UpdateUsageCount()
                        If UtilCommon.IsSettingTrue("PDFBrowser") Then
                            ' True only when the name ends in ".pdf" in any letter case, for
                            ' example "Report.PDF".
                            If CUfileList.FileName.LastIndexOf(".pdf", StringComparison.OrdinalIgnoreCase) = CUfileList.FileName.Length - 4 Then
                                Call UtilFile.SendPDFConvertRequest(CUfileList)
                            End If
                        End If

                    End If


                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The extension is taken without its dot, trimmed and lower-cased, so "Setup.EXE " yields
    ''' "exe".
    ''' </summary>
    Private Shared Function IsExcludedExtension(ByVal strExceptions As String, ByVal strFileName As String) As Boolean
        Dim strExtension As String = System.IO.Path.GetExtension(strFileName.Trim()).Replace(".", "").Trim().ToLowerInvariant()
        ' Commas are wrapped round both sides so only whole entries match: ",asp," matches "asp"
        ' but not "aspx". A file with no extension searches for ",," and is never excluded.
        Return ("," & strExceptions).IndexOf("," & strExtension & ",") <> -1
    End Function
End Class
