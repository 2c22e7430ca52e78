Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.ContentUpdate
Imports Renmenex.Labelling

Public Class Course
    Inherits System.Web.UI.Page

    'Referenz auf das Labelling Object
    Private CULabelling As Labelling.Labelling
    Private t As Contact.Course
    ''' <summary>
    ''' One Lesson instance is reused for every lesson: LessonID is set, then LessonResults refills
    ''' LessonTotal, LessonActiv and LessonAborted, so those values belong to whichever lesson was
    ''' loaded last.
    ''' </summary>
    Private Lesson As Contact.Lesson
    Public Obj As Obj
    ''' <summary>
    ''' Assigned only while handling a move-up request (UpObjID in the query string).
    ''' </summary>
    Public LessonObj As Obj

    Private WebID As String
    Private MaskLanguage As String
    ''' <summary>
    ''' Taken from the pf query parameter and placed, HTML-encoded, into each preview link path in
    ''' LessonGrid_RowDataBound.
    ''' </summary>
    Private PublicFolder As String

#Region " Durch Web Form-Designer generierter Code "

    'Hinweis: Die folgende Prozedur ist für den Web Form-Designer erforderlich.
    'Das Bearbeiten kann mit dem Web Form-Designer erfolgen.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Diese Methode ist für den Web Form-Designer erforderlich.
        'Das Bearbeiten kann mit dem Web Form-Designer erfolgen.  
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs in a fixed order: language and labelling, the page object, the course record, then the
    ''' first-request fill, the move-up redirect, the publish button script and finally the grid
    ''' binding, which runs on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Falls back to "0" when reading Identity.UILanguageId throws, so CInt(MaskLanguage) still
        ' works for labelling and the dropdown queries.
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        ' WebID stays Nothing when the query string has no WebID, and CInt(Nothing) later turns
        ' that into a WebId of 0.
        If Request.QueryString("WebID") <> "" Then WebID = Request.QueryString("WebID")

        CULabelling = New Labelling.Labelling(CInt(MaskLanguage))

        Obj = New Obj
        Obj.Load(CInt(Request.QueryString("page_id")))
        Obj.LanguageCode = CInt(Request.QueryString("lang"))
        Obj.WebId = CInt(WebID)
        PublicFolder = Request.QueryString("pf")

        Lesson = New Contact.Lesson
        t = New Contact.Course

        'Kurs einlesen
        t.ExistCourse(Obj.Id)
        ' CourseID must be set before searchCourse, because FillContent and SaveButton_Click rely
        ' on the values that searchCourse loads into t.
        t.CourseID = Obj.Id
        t.searchCourse()


        ' Filling only on the first request keeps the values the user posted, since click handlers
        ' such as SaveButton_Click run after Page_Load and read the controls.
        If Me.Page.IsPostBack = False Then
            Labelling()
            FillContent()
        End If

        If Request.QueryString("UpObjID") <> "" Then
            LessonObj = New Obj(CInt(Request.QueryString("UpObjID")))
            ' Lowers the lesson's position under this course by one, but never below 1. For
            ' example, position 3 becomes 2, while position 1 stays 1.
            If LessonObj.GetRelationTo(Obj.Id).Position > 1 Then
                LessonObj.GetRelationTo(Obj.Id).Position -= 1
            End If
            ' The redirect URL omits UpObjID, so reloading the resulting page does not move the
            ' lesson again. parent_id comes from GetParentObjects()(1), the same as in the grid's
            ' arrow links.
            Response.Redirect("course.aspx?pf=" & Request.QueryString("pf") & "&parent_id=" + Obj.GetParentObjects()(1).Id.ToString() & "&page_id=" + Obj.Id.ToString() + "&lang=" + Obj.LanguageCode.ToString() & "&WebID=" + Obj.WebId.ToString())
        End If

        ' For a CourseID of 42 this renders onclick="openworkflow('Publish',42)", a client-side
        ' function the page's script must supply.
        ActivateButton.Attributes.Add("onclick", "openworkflow('Publish'," & CStr(t.CourseID) & ")")

        ' Rebinding on postbacks too means LessonGrid_RowDataBound rebuilds every row's HTML on
        ' each request.
        BoundLessonGrid()

    End Sub

    Private Sub Labelling()
        Me.Page.Title = CULabelling.getString("RenmenexDeliveryLabel")
        ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexDeliveryLabel")
        TitleLabel.InnerText = Obj.Caption
        TabLabel.Text = Obj.Caption
        ' The object's Id is appended directly to the FormURL property value.
        FormURLLabel.InnerText = Obj.Properties("FormURL").Value & Obj.Id.ToString()
        FormURLBezLabel.InnerText = CULabelling.getString("URLPublicFormLabel")
        CaptionLabel.InnerText = CULabelling.getString("CaptionLabel")
        IntervalLabel.InnerText = CULabelling.getString("IntervalLabel")
        HoursLabel.InnerText = CULabelling.getString("TimeLabel")
        PublicURLLabel.InnerText = CULabelling.getString("URLWebDescriptionLabel")
        ActivateButton.Value = CULabelling.getString("ActivateLabel")
        NewLessonletterButton.Text = CULabelling.getString("NewLessonButton")
        SaveButton.Text = CULabelling.getString("SaveButton")
        CourseTitleHeaderLiteral.Text = CULabelling.getString("AutoresponderLabel")
        CourseStatisticHeaderLiteral.Text = ""
        CourseTotalHeaderLiteral.Text = CULabelling.getString("TotalLabel")
        CourseActivHeaderLiteral.Text = CULabelling.getString("ActiveLabel")
        CourseAbortedHeaderLiteral.Text = CULabelling.getString("AbortedLabel")

        ' Column indexes 0 to 8 must match the cell indexes that LessonGrid_RowDataBound writes
        ' into.
        LessonGrid.Columns(0).HeaderText = CULabelling.getString("LessonLabel")
        LessonGrid.Columns(0).ItemStyle.CssClass = "Title"
        LessonGrid.Columns(1).HeaderText = CULabelling.getString("PreviewLabel")
        LessonGrid.Columns(2).HeaderText = ""
        LessonGrid.Columns(3).HeaderText = CULabelling.getString("DispatchLabel")
        LessonGrid.Columns(4).HeaderText = CULabelling.getString("CurrentLabel")
        LessonGrid.Columns(5).HeaderText = CULabelling.getString("AbortedLabel")
        LessonGrid.Columns(6).HeaderText = ""
        LessonGrid.Columns(7).HeaderText = ""
        LessonGrid.Columns(8).HeaderText = ""
    End Sub

    Private Sub FillContent()
        CaptionTextBox.Text = Obj.Caption
        PublicURLTextBox.Text = Obj.Properties("PublicURL").Value
        ' Both lists show only rows with status 1 in the mask language. The id and text aliases
        ' match the fields that fillDropDown binds.
        fillDropDown(IntervalDropDown, "SELECT interval_id AS id, description AS text FROM NL_COURSE_INTERVAL WHERE (status = 1) AND (fk_language_id = " & CInt(MaskLanguage).ToString() & ") ORDER BY interval_id")
        fillDropDown(HoursDropDown, "SELECT hour_id AS id, description AS text FROM NL_COURSE_HOUR WHERE (status = 1) AND (fk_language_id = " & CInt(MaskLanguage).ToString() & ") ORDER BY hour_id")
        ' Clears any earlier selection before selecting the stored value. If t's value is not in
        ' the list, nothing is selected explicitly and the DropDownList shows its first item.
        IntervalDropDown.SelectedIndex = -1
        If IntervalDropDown.Items.FindByValue(CStr(t.IntervalCourse)) IsNot Nothing Then IntervalDropDown.Items.FindByValue(CStr(t.IntervalCourse)).Selected = True
        IntervalCheckBox.Checked = t.IntervalVisible
        HoursDropDown.SelectedIndex = -1
        If HoursDropDown.Items.FindByValue(CStr(t.HourCourse)) IsNot Nothing Then HoursDropDown.Items.FindByValue(CStr(t.HourCourse)).Selected = True
        HoursCheckBox.Checked = t.HourVisible

        FillCourseTotal()
    End Sub

    Private Sub fillDropDown(ByVal ddl As DropDownList, ByVal sqlString As String)
        ' The reader is consumed by DataBind and closed right after it.
        Dim rs As SqlDataReader = Contact.DB.GetReader(sqlString)
        ddl.DataValueField = "id"
        ddl.DataTextField = "text"
        ddl.DataSource = rs
        ddl.DataBind()
        rs.Close()
    End Sub

    Private Sub FillCourseTotal()
        CourseTitleLiteral.Text = Obj.Caption
        CourseStatisticLiteral.Text = ""

        Dim total As Integer = 0
        Dim activ As Integer = 0
        Dim aborted As Integer = 0
        ' Iterates the same Obj.Objects collection that BoundLessonGrid shows, so the totals match
        ' the grid rows.
        For Each Lesson_Obj As Obj In CType(Obj.Objects, CUCollection)
            Lesson.LessonID = Lesson_Obj.Id
            Lesson.LessonResults()

            ' Each lesson's count is read as a number with CDbl and added. For example, lessons
            ' with totals "3" and "5" give 8.
            total = CInt(total + CDbl(Lesson.LessonTotal))
            activ = CInt(activ + CDbl(Lesson.LessonActiv))
            aborted = CInt(aborted + CDbl(Lesson.LessonAborted))
        Next

        CourseTotalLiteral.Text = CStr(total)
        CourseActivLiteral.Text = CStr(activ)
        CourseAbortedLiteral.Text = CStr(aborted)
    End Sub

    Private Sub BoundLessonGrid()
        LessonGrid.DataSource = Obj.Objects
        LessonGrid.DataBind()
        LessonGrid.Visible = True
    End Sub

    Protected Sub LessonGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles LessonGrid.RowDataBound
        Dim rowLessonObj As Obj

        Dim oID As String = ""
        Dim strSQL As String = ""
        Dim statusImageName As String = "status_inactiv"

        ' DataItemIndex is -1 for header and footer rows, which have no lesson to fill in.
        If e.Row.DataItemIndex > -1 Then

            rowLessonObj = CType(e.Row.DataItem, Obj)

            ' Finds this lesson's delivery rows with obj_type 23, test > 0 and status > 1. Each
            ' row adds one preview link whose image is chosen by fk_language_id, and cell 1 stays
            ' empty when there are none.
            strSQL = "SELECT newsletterdelivery_id, fk_language_id " & _
            "FROM NL_DELIVERY " & _
            "WHERE (newsletter_id = " & rowLessonObj.Id.ToString() & ") AND (obj_type = 23) AND (test > 0) AND (status > 1)"

            Dim rs As SqlDataReader = Contact.DB.GetReader(strSQL)
            While rs.Read
                oID &= "<a href=""http://www.publishing.example/" & Server.HtmlEncode(PublicFolder) & "/cp.aspx?c=true&ln=" & CStr(rs("fk_language_id")) & "&ni=" & CStr(rs("newsletterdelivery_id")) & """ target=""_new""><img src=""img/class/class23-L" & CStr(rs("fk_language_id")) & ".gif"" border=""0"" /></a>"
            End While
            rs.Close()
            e.Row.Cells(1).Text = oID
            Lesson.LessonID = rowLessonObj.Id
            Lesson.LessonResults()
            e.Row.Cells(3).Text = Lesson.LessonTotal
            e.Row.Cells(4).Text = Lesson.LessonActiv
            e.Row.Cells(5).Text = Lesson.LessonAborted
            ' The status icon shows as active only when the lesson's ParPage relation is
            ' Published.
            If rowLessonObj.Relations(ParentTypes.ParPage).Status = RelationStatus.Published Then
                statusImageName = "status_activ"
            End If
            e.Row.Cells(6).Text = "<a href=""page.aspx?parent_id=" + Obj.Id.ToString() + "&page_id=" + rowLessonObj.Id.ToString() + "&lang=" + Obj.LanguageCode.ToString() & "&WebID=" + Obj.WebId.ToString() + """><img src=""img/icon/" & statusImageName & ".gif"" border=""0"" /></a>"
            e.Row.Cells(7).Text = "<a href=""page.aspx?parent_id=" + Obj.Id.ToString() + "&page_id=" + rowLessonObj.Id.ToString() + "&lang=" + Obj.LanguageCode.ToString() & "&WebID=" + Obj.WebId.ToString() + """><img src=""img/icon/letter-pencil.gif"" border=""0"" /></a>"
            ' The up-arrow link returns to course.aspx with UpObjID, which Page_Load handles. pf
            ' is URL-encoded for the query string and then HTML-encoded for the attribute.
            e.Row.Cells(8).Text = "<a href=""course.aspx?pf=" & Server.HtmlEncode(Server.UrlEncode(Request.QueryString("pf"))) & "&parent_id=" + Obj.GetParentObjects()(1).Id.ToString() + "&page_id=" + Obj.Id.ToString() + "&lang=" + Obj.LanguageCode.ToString() & "&WebID=" + Obj.WebId.ToString() & "&UpObjID=" + rowLessonObj.Id.ToString() + """><img src=""img/icon/arrowup.gif"" border=""0"" /></a>"
        End If
    End Sub

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' An empty caption box leaves the existing caption unchanged instead of clearing it.
        If CaptionTextBox.Text <> "" Then Obj.Caption = CaptionTextBox.Text
        Obj.Properties("PublicURL").Value = PublicURLTextBox.Text

        t.IntervalCourse = Convert.ToInt32(IntervalDropDown.SelectedValue)
        t.IntervalVisible = IntervalCheckBox.Checked
        t.HourCourse = Convert.ToInt32(HoursDropDown.SelectedValue)
        t.HourVisible = HoursCheckBox.Checked
        ' Every save sets Status to 3 before saveCourse writes the course.
        t.Status = 3
        t.saveCourse()


        ' Reloads the controls from Obj and t after saving, because Page_Load skips FillContent on
        ' postbacks.
        FillContent()
    End Sub

    Private Sub NewLessonletterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewLessonletterButton.Click
        ' Unlike the move-up links, parent_id here comes from Obj.Parent. TempFolder passes on the
        ' TemplateLibraryID property.
        Response.Redirect("selectNewsletter.aspx?parent_id=" + Obj.Parent.Id.ToString() + "&page_id=" + Obj.Id.ToString() + "&lang=" + Obj.LanguageCode.ToString() + "&WebID=" + Obj.WebId.ToString() + "&TempFolder=" & Obj.Properties("TemplateLibraryID").Value)
    End Sub
End Class
