Partial Public Class Course

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TitleLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ActivateButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents ActivateButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''NewLessonletterButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents NewLessonletterButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TabLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents TabLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''FormURLBezLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents FormURLBezLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FormURLLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents FormURLLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CaptionLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CaptionLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CaptionTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CaptionTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''IntervalLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents IntervalLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''IntervalDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents IntervalDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''IntervalCheckBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents IntervalCheckBox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''HoursLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents HoursLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''HoursDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents HoursDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''HoursCheckBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents HoursCheckBox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''PublicURLLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents PublicURLLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PublicURLTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents PublicURLTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SaveButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CourseTitleHeaderLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseTitleHeaderLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseStatisticHeaderLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseStatisticHeaderLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseTotalHeaderLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseTotalHeaderLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseActivHeaderLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseActivHeaderLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseAbortedHeaderLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseAbortedHeaderLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseTitleLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseTitleLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseStatisticLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseStatisticLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseTotalLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseTotalLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseActivLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseActivLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CourseAbortedLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CourseAbortedLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''LessonGrid-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents LessonGrid As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''ContainerInfoPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents ContainerInfoPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CheckBox1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CheckBox1 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft in die Designdatei verschieben.
    '''</remarks>
    Protected WithEvents CheckBox2 As Global.System.Web.UI.WebControls.CheckBox
End Class
