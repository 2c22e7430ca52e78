Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports T = Tests.Part_005_Tasks_Tests

''' <summary>
''' 005: the file tasks' checks of the objects that use a file (CleanUpIntranetFiles, RetrieveFileInformation), run through
''' the engine as Scheduler.aspx?hourly=1 runs it, read back in the files, the database and the task's DEVLOG row.
''' </summary>
Public Class Part_005_FileUsageChecks_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    ''' <summary>An object of the class under the page with the relation's status, showing the file name of the folder.</summary>
    Private Shared Function FileObj(classId As Integer, status As Integer, folder As String, name As String) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", name), New SqlParameter("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (3, @o, 1, @s)", New SqlParameter("@o", id), New SqlParameter("@s", status))
        T.SetProp(id, "Filename", name)
        T.SetProp(id, "TemplatePath", folder)
        Return id
    End Function

    ''' <summary>
    ''' CleanUpIntranetFiles keeps the image that an image object on a published page shows (udsp_CU_Check_Image_Status),
    ''' and deletes the one whose image object is deleted.
    ''' </summary>
    <Fact>
    Public Sub CleanUpIntranetFiles_keeps_the_image_a_live_page_shows()
        Dim folder = "intranetimg" & Now.Ticks
        Dim docs = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "root", folder)
        IO.Directory.CreateDirectory(docs)
        For Each name In {"live.jpg", "deleted.jpg"}
            IO.File.WriteAllText(IO.Path.Combine(docs, name), name)
        Next
        FileObj(6, 3, "/" & folder & "/", "live.jpg")
        FileObj(6, 9, "/" & folder & "/", "deleted.jpg")

        T.RunTask(T.NewPage(), 29, value1:=folder, viaScheduler:=True)

        Assert.Equal("live.jpg", IO.Path.GetFileName(Assert.Single(IO.Directory.GetFiles(docs))))
    End Sub

    ''' <summary>
    ''' RetrieveFileInformation links the download object that names a file it enters to that file (_CUB_FILES_Object), not
    ''' one of another folder; its DEVLOG row keeps the text each step appends.
    ''' </summary>
    <Fact>
    Public Sub RetrieveFileInformation_links_the_download_object_to_its_file()
        Dim folder = "rfo" & Now.Ticks
        Dim path = IO.Path.Combine(CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")), folder, "files")
        IO.Directory.CreateDirectory(path)
        IO.File.WriteAllText(IO.Path.Combine(path, "a.pdf"), "pdf")
        Dim download = FileObj(9, 1, "/" & folder & "/files/", "a.pdf")
        Dim other = FileObj(9, 1, "/" & folder & "/other/", "a.pdf")
        Dim web = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('rfoweb', 1, 'rfoweb')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (1, @w, 1, 1)", New SqlParameter("@w", web))
        Try
            T.SetProp(web, "TemplatePath", "/" & folder & "/")
            Dim wf = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('wf', 3, 'wf')")
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@w, @o, 1, 1)", New SqlParameter("@w", web), New SqlParameter("@o", wf))
            T.RunTask(wf, 27, viaScheduler:=True)

            Assert.Equal(CStr(download), CStr(Scalar("SELECT group_concat(o.fk_obj_id) FROM _CUB_FILES_Object o JOIN _CUB_FILES f ON f._CUB_FILES_Id = o.fk_CUB_FILES_Id WHERE f.templatepath = @t AND o.fk_obj_id IN (@d, @x)",
                                                      New SqlParameter("@t", "/" & folder & "/files/"), New SqlParameter("@d", download), New SqlParameter("@x", other))))
            Dim log = CStr(Scalar("SELECT [Value] FROM DEVLOG WHERE [Value] LIKE '%RetrieveFileInformation%' AND [Value] LIKE @p", New SqlParameter("@p", "%/" & folder & "/%")))
            Assert.Contains("LoadPhysicalFiles - End", log)
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
        End Try
    End Sub

End Class
