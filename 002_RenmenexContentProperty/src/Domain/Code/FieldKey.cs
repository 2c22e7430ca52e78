/*
 * Enumerations for the content-property domain: content field keys, input widget kinds, login
 * roles, property content kinds, rights levels and upload origins.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Code
{
    /// <summary>
    /// The values are implicit. The blank-line groups therefore run 0–12, 13–16, 17–20, 21–32,
    /// 33–44, 45–50 and 51–57, and BaseContentObjId is 58. Inserting or moving a member renumbers
    /// every member after it.
    /// </summary>
    public enum FieldKey
    {
        CoFi_ContentName,
        CoFi_Version,
        CoFi_Settings_PageSize,
        CoFi_Settings_SortBy,
        CoFi_Settings_Filter,
        CoFi_ContentFreeMeetingPlace,
        CoFi_Settings_FromLastDay,
        CoFi_EditorStatus,
        CoFi_ContentStatus,
        CoFi_Classification,
        CoFi_Priority,
        CoFi_AppointmentType,
        CoFi_InvitationType,

        CoFi_SwitchDelete,
        CoFi_SwitchArchive,
        CoFi_ToDo_SwitchClose,
        CoFi_Settings_HideViewed,

        CoFi_DeleteExpired,
        CoFi_DateToDo_Closed,
        CoFi_Date_AppointmentFrom,
        CoFi_Date_AppointmentTo,

        CoFi_DateCreate,
        CoFi_DateLastModify,
        CoFi_DateLastModify_Display,
        CoFi_DateContent,
        CoFi_DateValidFrom,
        CoFi_DateValidTo,
        CoFi_DateToDo_Begin,
        CoFi_DateToDo_End,
        CoFi_DateDelete,
        CoFi_DateArchive,
        CoFi_Settings_ContentFromDate,
        CoFi_Settings_ContentToDate,

        CoFi_OptionalPerson,
        CoFi_InvitedPerson,
        CoFi_ContentMeetingPlace,
        CoFi_ToDoClosedBy,
        CoFi_ContentExpressionLinking,
        CoFi_ContentExpressionGlossary,
        CoFi_ContentOrigin,
        CoFi_ContentType,
        CoFi_ContentTheme,
        CoFi_ContentTag,
        CoFi_ContentProject,
        CoFi_ContentDossier,

        /// <summary>
        /// Each _Pending key follows the group above in the same order, Origin through Dossier, so
        /// 45–50 pair with 39–44.
        /// </summary>
        CoFi_ContentOrigin_Pending,
        CoFi_ContentType_Pending,
        CoFi_ContentTheme_Pending,
        CoFi_ContentTag_Pending,
        CoFi_ContentProject_Pending,
        CoFi_ContentDossier_Pending,

        CoFi_Author,
        CoFi_Publisher,
        CoFi_Responsible,
        CoFi_RightsUserGroup,
        CoFi_RightsUserGroupRoleBased,
        CoFi_RightsUserContent,
        CoFi_Settings_AllowFilterBy,
        // Keys of the other version with no field of their own here.
        BaseContentObjId,
        BaseContentTransferUnitId,
    }

    public enum FieldType
    {
        Textbox,
        Textarea,
        Wysiwyg,
        Dropdown,
        Checkbox,
        Date,
        DateTime,
        MenuTextbox
    }

    /// <summary>
    /// Numbering starts at 1, from Owner 1 to Confirmer 6. default(LoginRole) is 0 and matches no
    /// member.
    /// </summary>
    public enum LoginRole
    {
        Owner = 1,
        Member,
        MemberWithoutRights,
        Visitor,
        Viewer,
        Confirmer
    }

    public enum PropertyContentType
    {
        None,
        Origin,
        Contact,
        ContactLogin,
        ContactLoginGroup,
        // Another version's names: base contents of every kind carry None here.
        Basic = None,
        Dossier = None
    }
    /// <summary>
    /// The explicit values are 1, 2, 10, 20, 30, 40, 41, 90 and 100, so casting to int gives these
    /// values, not positions. No member is 0.
    /// </summary>
    public enum Right
    {
        Visible = 1,
        Use = 2,
        AddNew = 10,
        Modification = 20,
        ManageRights = 30,
        Publish = 40,
        Confirm = 41,
        Delete = 90,
        FullControl = 100
    }

    public enum UploadOrigin
    {
        Backend = 1,
        Intranet = 2,
        // A document linked from the back end.
        Link = Backend
    }
}
