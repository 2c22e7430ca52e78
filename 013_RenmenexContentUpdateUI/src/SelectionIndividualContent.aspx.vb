' This page edits who sees an object's individual content: explicitly listed contacts, condition
' groups built over contact fields, or both. Page labels and button captions are set on every
' request. On the first request only, the page reads obj_id from the query string and fills the
' field list, one function dropdown per field type and the lookup dropdowns for list-type fields.
' It then reads the object's IndividualContent setting to choose which sections to show and
' preload. Most localized texts are written into hidden inputs so they travel to the browser with
' the page.
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.Data.Common
Imports System.Web.UI.WebControls

Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.MultiText

Partial Public Class SelectionIndividualContent
    Inherits System.Web.UI.Page

    Public Obj As Obj

    ''' <summary>
    ''' UI language id of the current identity, passed to the labelling object and to every data
    ''' load so lists come back in that language.
    ''' </summary>
    Private MaskLanguage As Integer
    Private CULabelling As Renmenex.Labelling.Labelling

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The string "0" is converted implicitly to the integer 0, which stays the language if
        ' reading the identity's language throws below.
        MaskLanguage = "0"
        ' Any exception here is swallowed, so a missing or broken identity falls back to language
        ' 0 instead of failing the page.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch ex As Exception
        End Try

        ' Built fresh per request with the chosen language, and needed before Labelling() and the
        ' tab title below.
        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

        'Labelling Setup
        Labelling()

        'Defining language dependant tab titles
        MaskTabbar1.AddTab(CULabelling.getString("PersonalizeContentLabel"), "")

        ' Data loading, visibility and close handlers run only on the first request; labels above
        ' run on postbacks too.
        If Not Page.IsPostBack Then

            Dim obj_id As Integer = 0
            ' A missing or non-numeric obj_id leaves obj_id at 0, which is still stored and used
            ' for the lookups below.
            If Not Request.QueryString("obj_id") Is Nothing Then
                Integer.TryParse(Request.QueryString("obj_id").ToString(), obj_id)
            End If
            hidObjID.Value = obj_id.ToString()

            'Load Initial data
            LoadFields(MaskLanguage)
            ' Each function dropdown is bound to the functions of one field type id, from 1 to 6,
            ' one per value editor.
            LoadConditions(MaskLanguage, 1, drpIntCondition)
            LoadConditions(MaskLanguage, 2, drpNumberCondition)
            LoadConditions(MaskLanguage, 3, drpTextCondition)
            LoadConditions(MaskLanguage, 4, drpBoolCondition)
            LoadConditions(MaskLanguage, 5, drpDateCondition)
            LoadConditions(MaskLanguage, 6, drpDropdownCondition)
            LoadDropdownFields(MaskLanguage)

            'Turn on group divs based on the object's individual content setting
            Dim individualcontent_type As Integer = GetIndividualContentType(obj_id)
            ' Both sections start hidden, so a setting of 0, a negative value or any value above 3
            ' shows neither section.
            divContactsGroup.Visible = False
            divGroups.Visible = False
            ' Setting 1 preloads and shows contacts, 2 preloads and shows condition groups, and 3
            ' does both.
            If individualcontent_type > 0 Then
                If individualcontent_type = 1 Then
                    hidContacts.Value = Renmenex.Contact.Condition.GetContacts(obj_id)
                    divContactsGroup.Visible = True
                ElseIf individualcontent_type = 2 Then
                    hidConditions.Value = Renmenex.Contact.Condition.GetConditions(obj_id)
                    divGroups.Visible = True
                ElseIf individualcontent_type = 3 Then
                    hidContacts.Value = Renmenex.Contact.Condition.GetContacts(obj_id)
                    divContactsGroup.Visible = True
                    hidConditions.Value = Renmenex.Contact.Condition.GetConditions(obj_id)
                    divGroups.Visible = True
                End If
            End If

            'Close buttons
            Dim js_close As String = "javascript:window.close();"
            ' All four close and cancel buttons only close the browser window on the client; no
            ' postback is made.
            btnClose.Attributes.Add("onclick", js_close)
            btnCancel.Attributes.Add("onclick", js_close)
            btnCancelContacts.Attributes.Add("onclick", js_close)
            btnCloseContacts.Attributes.Add("onclick", js_close)
        End If
    End Sub

    ''' <summary>
    ''' Sets captions and hidden label texts from the labelling object, so CULabelling must already
    ''' exist when this runs.
    ''' </summary>
    Private Sub Labelling()


        'Individual Contact Selection
        divContactTitle.InnerText = CULabelling.getString("ContactsLabel")
        btnSaveContacts.Value = CULabelling.getString("SaveButton")
        btnCloseContacts.Value = CULabelling.getString("Close2Button")
        btnCancelContacts.Value = CULabelling.getString("CancelButton")

        hidContactIDLabel.Value = CULabelling.getString("ContactIDLabel")
        hidLastNameLabel.Value = CULabelling.getString("LastNameLabel")
        hidFirstNameLabel.Value = CULabelling.getString("FirstNameLabel")
        hidEmailLabel.Value = CULabelling.getString("EmailLabel")
        hidAddNewContactLabel.Value = CULabelling.getString("AddNewContactLabel")

        'Conditions
        divGroupTitle.InnerText = CULabelling.getString("ConditionsLabel")
        hidSelectionsGroupLabel.Value = CULabelling.getString("SelectionsGroupLabel")
        hidSelectionFieldsLabel.Value = CULabelling.getString("SelectionFieldsLabel")
        hidFunctionLabel.Value = CULabelling.getString("FunctionLabel")
        hidValueLabel.Value = CULabelling.getString("ValueLabel")

        hidAddNewConditionLabel.Value = CULabelling.getString("AddNewConditionLabel")
        ' ConfirmDeleteItemLabel is used as a format string whose {0} is filled with the localized
        ' noun for the item being deleted.
        hidConfirmDeleteContactLabel.Value = String.Format(CULabelling.getString("ConfirmDeleteItemLabel"), CULabelling.getString("ContactLabel"))
        hidConfirmDeleteSelectionLabel.Value = String.Format(CULabelling.getString("ConfirmDeleteItemLabel"), CULabelling.getString("SelectionLabel"))
        hidConfirmDeleteGroupLabel.Value = String.Format(CULabelling.getString("ConfirmDeleteItemLabel"), CULabelling.getString("GroupLabel"))

        hidDataSavedSuccessfullyLabel.Value = CULabelling.getString("DataSavedSuccessfullyLabel")
        hidDataSavedUnsuccessfullyLabel.Value = CULabelling.getString("DataSavedUnsuccessfullyLabel")

        hidInvalidNumericLabel.Value = CULabelling.getString("InvalidNumericLabel")
        hidInvalidIntegerLabel.Value = CULabelling.getString("InvalidIntegerLabel")
        hidInvalidDateLabel.Value = CULabelling.getString("InvalidDateLabel")

        ' InnerHtml is used so the plus image can precede the localized caption.
        lnkNewGroup.InnerHtml = "<img src='img/plus.gif' border='0px' alt=''/>&nbsp;" & CULabelling.getString("AddNewConditionGroupLabel")

        'Save, Close and Cancel buttons
        btnSave.Value = CULabelling.getString("SaveButton")
        btnClose.Value = CULabelling.getString("Close2Button")
        btnCancel.Value = CULabelling.getString("CancelButton")
    End Sub

    ''' <summary>
    ''' Fills the template field list. Each item's value packs four parts separated by "|"; for
    ''' example, id 7, type 6, type name "Dropdown" and table "NL_SEX" give "7|6|dropdown|nl_sex".
    ''' CStr on a DBNull value throws, so every column read here must be non-null in each row.
    ''' </summary>
    Private Sub LoadFields(ByVal language As Integer)
        drpFieldTemp.Items.Clear()
        Dim dt As DataTable = Renmenex.Contact.Condition.GetFields(language)
        If Not dt Is Nothing Then
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim id As Integer = CInt(dt.Rows(i)("_CUB_sys_ConditionField_id"))
                Dim name As String = CStr(dt.Rows(i)("name"))

                Dim type_id As Integer = CInt(dt.Rows(i)("fk_CUB_sys_ConditionFieldType_id"))
                Dim type_name As String = CStr(dt.Rows(i)("TypeName"))
                Dim tableName As String = CStr(dt.Rows(i)("tableName_DropdownValue"))

                drpFieldTemp.Items.Add(New ListItem(name, String.Format("{0}|{1}|{2}|{3}", id, type_id, type_name.ToLower(), tableName.ToLower())))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Binds the functions allowed for one field type, showing FunctionName and posting the
    ''' function id.
    ''' </summary>
    Private Sub LoadConditions(ByVal language As Integer, ByVal conditionFieldType_id As Integer, ByVal drp As HtmlControls.HtmlSelect)

        drp.Items.Clear()

        drp.DataTextField = "FunctionName"
        drp.DataValueField = "_CUB_sys_ConditionFunction_id"
        drp.DataSource = Renmenex.Contact.Condition.GetFunctions(conditionFieldType_id, language)
        drp.DataBind()

    End Sub

    ''' <summary>
    ''' Fills one lookup dropdown per list-type field. Some calls give only the table, and others
    ''' also give the text and id column names. BindDropdownFields always binds "name" and "id", so
    ''' each result must expose those columns.
    ''' </summary>
    Private Sub LoadDropdownFields(ByVal language As Integer)
        Dim dt As DataTable
        dt = Renmenex.Contact.Condition.GetData("NL_CONTACTTYPE", language)
        BindDropdownFields(drpCONTACTTYPE, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_SALUTATION", "salutation", "salutation_id", language)
        BindDropdownFields(drpSALUTATION, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_TITLE", "title", "title_id", language)
        BindDropdownFields(drpTITLE, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_REGION", "region", "region_id", language)
        BindDropdownFields(drpREGION, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_COUNTRY", language)
        BindDropdownFields(drpCOUNTRY, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_SEX", "sex", "sex_id", language)
        BindDropdownFields(drpSEX, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_MARITALSTATUS", "marital_status", "marital_status_id", language)
        BindDropdownFields(drpMARITALSTATUS, dt)
        dt = Renmenex.Contact.Condition.GetData("LANGUAGE", language)
        BindDropdownFields(drpLANGUAGE, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_POSITION", "position_name", "position_id", language)
        BindDropdownFields(drpPOSITION, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_JOB", "job", "job_id", language)
        BindDropdownFields(drpJOB, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_BRANCH", "branch", "branch_id", language)
        BindDropdownFields(drpBRANCH, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_DEPARTEMENT", "departement", "departement_id", language)
        BindDropdownFields(drpDEPARTEMENT, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_EMPLOYEES", language)
        BindDropdownFields(drpEMPLOYEES, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_CONTACTSTATUS", language)
        BindDropdownFields(drpCONTACTSTATUS, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_MAILFORMAT", language)
        BindDropdownFields(drpMAILFORMAT, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_SUPPLEMENT1", "supplement", "supplement_id", language)
        BindDropdownFields(drpSUPPLEMENT1, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_SUPPLEMENT2", "supplement", "supplement_id", language)
        BindDropdownFields(drpSUPPLEMENT2, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_SUPPLEMENT3", "supplement", "supplement_id", language)
        BindDropdownFields(drpSUPPLEMENT3, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_SUPPLEMENT4", "supplement", "supplement_id", language)
        BindDropdownFields(drpSUPPLEMENT4, dt)
        dt = Renmenex.Contact.Condition.GetData("NL_INVESTORTYPE", "investorType", "investorType_Id", language)
        BindDropdownFields(drpINVESTORTYPE, dt)
    End Sub
    ''' <summary>
    ''' Shared binder for lookup lists; clearing first keeps a rebind from appending duplicates.
    ''' </summary>
    Private Sub BindDropdownFields(ByVal drp As HtmlControls.HtmlSelect, ByVal data As DataTable)
        drp.Items.Clear()
        drp.DataTextField = "name"
        drp.DataValueField = "id"
        drp.DataSource = data
        drp.DataBind()
    End Sub

    ''' <summary>
    ''' Builds a quoted, comma-separated id list from the positive integers in the input, skipping
    ''' entries that do not parse or are 0 or less. For example, {"5", "x", "0", "12"} gives "'5',
    ''' '12'", and an input with no valid ids gives "".
    ''' </summary>
    Private Function GetAllocationIDs(ByVal location_ids As String()) As String
        Dim returnValue As String = ""

        For Each location_id As String In location_ids
            Dim allocation_id As Integer = 0
            Integer.TryParse(location_id, allocation_id)
            If allocation_id > 0 Then
                If returnValue = "" Then
                    returnValue = String.Format("'{0}'", allocation_id)
                Else
                    returnValue = returnValue & String.Format(", '{0}'", allocation_id)
                End If
            End If
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' Groups are split by "|", selections within a group by "$", and each selection's parameters
    ''' by "#"; only the first parameter, the id, is used. For example, "3#a#b$4#c|9#d" gives "'3',
    ''' '4', '9'". An empty string yields "", and a null string would throw on Split.
    ''' </summary>
    Private Function GetConditionAllocationIDs(ByVal groups As String) As String
        Dim returnValue As String = ""

        Dim groupList As String() = groups.Split("|"c)
        For Each groupstr As String In groupList
            Dim selectionList As String() = groupstr.Split("$"c)
            For Each selectionstr As String In selectionList
                Dim parameters As String() = selectionstr.Split("#"c)
                Dim allocation_id As Integer = 0
                Integer.TryParse(parameters(0), allocation_id)
                If allocation_id > 0 Then
                    If returnValue = "" Then
                        returnValue = String.Format("'{0}'", allocation_id)
                    Else
                        returnValue = returnValue & String.Format(", '{0}'", allocation_id)
                    End If
                End If
            Next
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' Loads the object and parses its IndividualContent property; a value that does not parse as
    ''' an integer gives 0, so no section is shown.
    ''' </summary>
    Private Function GetIndividualContentType(ByVal obj_id As Integer) As Integer

        Dim ob As New Obj(obj_id)
        Dim individualcontent_type As Integer = 0
        Integer.TryParse(ob.Properties("IndividualContent").Value, individualcontent_type)

        Return individualcontent_type

    End Function
End Class
