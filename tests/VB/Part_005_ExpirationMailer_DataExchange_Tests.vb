Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports T = Tests.Part_005_Tasks_Tests

''' <summary>
''' 005: the trial accounts' reminder (ExpirationMailer) and the data exchange's JSON files (DataExchange), run through
''' the engine as Scheduler.aspx?hourly=1 runs it, read back in the mail folder, the files and the database.
''' </summary>
Public Class Part_005_ExpirationMailer_DataExchange_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    Private Shared ReadOnly MailDir As String = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "mail")

    ''' <summary>
    ''' ExpirationMailer mails each contact whose login topic ends in as many days as the seeded reminder names (7):
    ''' the reminder's text with the contact's login, the topic's product and its status (English); a topic that ends
    ''' a day later gets no mail.
    ''' </summary>
    <Fact>
    Public Sub ExpirationMailer_mails_the_contacts_whose_trial_ends_in_7_days()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        For Each days In {7, 8}
            Dim contact = NewId("INSERT INTO NL_CONTACT (email, username) VALUES (@e, @u)", New SqlParameter("@e", "t" & days & tag & "@example.com"), New SqlParameter("@u", "trial" & days & tag))
            Scalar("INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, fk_subscribeStatus_id, valid_from, valid_to) VALUES (@c, 1, 1, GETDATE(), DATEADD(day, @d, GETDATE()))",
                   New SqlParameter("@c", contact), New SqlParameter("@d", days))
        Next
        Dim before = IO.Directory.GetFiles(MailDir)

        T.RunTask(T.NewPage(), 39, viaScheduler:=True)

        Dim mails = IO.Directory.GetFiles(MailDir).Except(before).Select(Function(f) IO.File.ReadAllText(f)).Where(Function(m) m.Contains(tag)).ToArray()
        Dim mail = Assert.Single(mails)
        Assert.Contains("To: t7" & tag & "@example.com", mail)
        Assert.Contains("From: ""Renmenex"" <noreply@example.com>", mail)
        Assert.Contains("Guten Tag trial7" & tag, mail)
        Assert.Contains("Newsletter Test (Trial)", mail)
    End Sub

    ''' <summary>A CU setting inserted through CUSettings.aspx, which renews the back end's cached settings.</summary>
    Private Shared Sub InsertSetting(key As String, value As String)
        Dim client = Admin()
        Dim settings = Html(Send(client, "CUSettings.aspx", Form(Html(Send(client, "CUSettings.aspx")), "btnInsertEntry", "x")))
        Send(client, "CUSettings.aspx", Form(settings, "txtInsID", CStr(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")), "txtInsKey", key,
                                             "txtInsValue", value, "btnSave", "x"))
    End Sub

    ''' <summary>
    ''' DataExchange (with DataExchangeEnable on) writes the page's JSON for the web Value1, fetched from the template
    ''' address Value3 with the web, object and action, as [page].json into the folder Value4, and logs it as new
    ''' (status 1); run again, the content is unchanged, so nothing is written or logged.
    ''' </summary>
    <Fact>
    Public Sub DataExchange_writes_the_pages_json_file_and_logs_it()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim run = Environment.GetEnvironmentVariable("CU_RUN")
        IO.File.WriteAllText(IO.Path.Combine(run, "sites", "root", tag & ".json"), "{""hotel"":""" & tag & """}")
        Dim page = T.NewPage()
        Dim field = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('DataExchange', 5, 'DataExchange')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @f, 1, 1)", New SqlParameter("@p", page), New SqlParameter("@f", field))
        T.SetProp(field, "Value", "1")
        Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) SELECT obj_prop_value_id, [value] FROM OBJ_PROP_VALUE WHERE obj_id = @f", New SqlParameter("@f", field))
        Scalar("DELETE FROM CU_SETTINGS WHERE cu_key = 'DataExchangeEnable'")
        InsertSetting("DataExchangeEnable", "true")
        Try
            For i = 1 To 2
                T.RunTask(page, 31, values:={"2", "Save", Site.BaseUrl & "/" & tag & ".json", "/dx" & tag}, viaScheduler:=True)
            Next
        Finally
            Scalar("UPDATE CU_SETTINGS SET cu_value = 'false' WHERE cu_key = 'DataExchangeEnable'")
            InsertSetting("DataExchangeTest" & tag, "1")
        End Try

        Assert.Equal("{""hotel"":""" & tag & """}", IO.File.ReadAllText(IO.Path.Combine(run, "sites", "ContentUpdate", "dx" & tag, page & ".json")))
        Assert.Equal("1", CStr(Scalar("SELECT group_concat(Status) FROM UNDA_Track_DataExchangeContent WHERE fk_UNDA_Data_Obj_id = @o AND fk_UNDA_Data_Obj_id_Web = 2",
                                      New SqlParameter("@o", page))))
    End Sub

End Class
