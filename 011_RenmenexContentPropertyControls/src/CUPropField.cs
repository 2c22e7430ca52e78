/*
 * A literal control that renders one content property of an object, chosen by FieldKey, as encoded
 * text, a localized yes/no, a formatted date or a joined list. ContentProperties is resolved
 * lazily from explicit ids or from the parent control. GetValue parses FieldKey and picks the
 * matching property, and the ToString overloads format it using Separator, SortDirection, MaxItem
 * and DateFormat. An empty result becomes Utility.SpanEmptyTag when ReturnSpanTagIfEmptyValue is
 * set; otherwise ExtendValue is appended to the value.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.ContentProperty.Render.Domain;
using FieldKeyType = Renmenex.ContentProperty.Render.Domain.FieldKey;

namespace Renmenex.ContentProperty.Controls {
    public class CUPropField : LiteralControl {
        #region Properties
        private Renmenex.ContentProperty.Render.Domain.ContentProperties _contentProperties;

        /// <summary>
        /// int.MinValue means an id was not given. Any id not above zero falls back to the parent,
        /// and an ObjId in that state makes ContentProperties borrow the parent's properties.
        /// </summary>
        public CUPropField() {
            BaseClientId = int.MinValue;
            ObjParentId = int.MinValue;
            ObjId = int.MinValue;
            LanguageId = int.MinValue;

            Separator = ",";
            SortDirection = "ASC";
            MaxItem = 0;
            ReturnSpanTagIfEmptyValue = true;
            ExtendValue = string.Empty;
        }

        public string Separator { get; set; }
        public string FieldKey { get; set; }
        public string SortDirection { get; set; }
        public string DateFormat { get; set; }
        public string ExtendValue { get; set; }
        public bool ReturnSpanTagIfEmptyValue { get; set; }

        public int MaxItem { get; set; }
        public int BaseClientId { get; set; }
        public int ObjParentId { get; set; }
        public int ObjId { get; set; }
        public int LanguageId { get; set; }

        /// <summary>
        /// Cached once it is non-null; a null result is computed again on each access. An explicit
        /// ObjId takes priority and fills any missing client, parent and language ids from the
        /// parent. Without it, the properties come from a BaseUserControl parent or from a parent
        /// whose exact type is CUPropFieldPlaceHolder.
        /// </summary>
        public Renmenex.ContentProperty.Render.Domain.ContentProperties ContentProperties {
            get {
                if (_contentProperties == null) {
                    if (ObjId > 0) {
                        var clientId = BaseClientId > 0 ? BaseClientId : Utility.GetClientIdFromParent(Parent);
                        var parentId = ObjParentId > 0 ? ObjParentId : Utility.GetObjParentIdFromParent(Parent);
                        var languageId = LanguageId > 0 ? LanguageId : Utility.GetLanguageIdFromParent(Parent);

                        _contentProperties = Utility.CreateContentProperties(clientId, parentId, ObjId, languageId);
                    }    else {
                        if (Parent != null) {
                            // Any parent deriving from BaseUserControl matches, including deeper
                            // subclasses.
                            if (Parent is BaseUserControl) {
                                var usControl = (BaseUserControl)Parent;
                                _contentProperties = usControl.ContentProperties;
                            }
                            else if (Parent.GetType() == typeof(CUPropFieldPlaceHolder)) {
                                var ph = (CUPropFieldPlaceHolder)Parent;
                                _contentProperties = ph.ContentProperties;
                            }
                        }
                    }
                }

                return _contentProperties;
            }
        }
        #endregion

        #region private functions
        /// <summary>
        /// Language 0 gives "Ja"/"Nein" and any other language gives "Yes"/"No". An explicit
        /// LanguageId above zero takes priority over the parent's language.
        /// </summary>
        private string ToString(bool val) {
            string res;

            var languageId = LanguageId > 0 ? LanguageId : Utility.GetLanguageIdFromParent(Parent);
            if (languageId == 0)
                res = val ? "Ja" : "Nein";
            else
                res = val ? "Yes" : "No";

            return res;
        }

        /// <summary>
        /// A null date returns defaultString. DateFormat wins when set. Otherwise language 0 uses
        /// day-first dotted dates and other languages use month-first slashed dates, with or
        /// without time.
        /// </summary>
        private string ToString(DateTime? val, bool includeTime = true, string defaultString = null) {
            var res = defaultString;
            if (!val.HasValue) return res;

            var languageId = LanguageId > 0 ? LanguageId : Utility.GetLanguageIdFromParent(Parent);
            var dateFormat = "";
            if (!string.IsNullOrEmpty(DateFormat)) dateFormat = DateFormat.Trim();
            else if (languageId == 0) dateFormat = includeTime ? "dd.MM.yyyy HH:mm" : "dd.MM.yyyy";
            else dateFormat = includeTime ? "MM/dd/yyyy HH:mm" : "MM/dd/yyyy";

            // At hour zero the time part is removed by cutting one character before the first "H"
            // or "h". For "dd.MM.yyyy HH:mm", H is at index 11, so Substring(0, 10) leaves
            // "dd.MM.yyyy"; any commas are dropped too. A format that starts with H is left as is.
            if (val.Value.Hour == 0) {
                var p = dateFormat.IndexOf("H", StringComparison.OrdinalIgnoreCase);
                if (p > 0)
                {
                    dateFormat = dateFormat.Substring(0, p - 1).Replace(",", "").Trim();
                }

                // This clears a property of the control itself. GetValue then appends nothing
                // after a midnight date, and ExtendValue stays cleared on this instance.
                ExtendValue = String.Empty;
            }

            res = val.Value.ToString(dateFormat);
            return res;
        }

        /// <summary>
        /// A null list returns defaultString. Otherwise sorting, joining and limiting are left to
        /// Utility.ToString, using the control's SortDirection, Separator and MaxItem.
        /// </summary>
        private string ToString(IEnumerable<string> sourceList, string defaultString = null) {
            var res = defaultString;
            if (sourceList == null) return res;

            return Utility.ToString(sourceList, SortDirection, Separator, MaxItem);
        }

        /// <summary>
        /// Same as the string overload, but for contact lists.
        /// </summary>
        private string ToString(IEnumerable<Contact> sourceList, string defaultString = null) {
            var res = defaultString;
            if (sourceList == null) return res;

            return Utility.ToString(sourceList, SortDirection, Separator, MaxItem);
        }

        /// <summary>
        /// Yields an empty string when FieldKey is empty or no properties are found, and that empty
        /// string then meets the empty-value rule at the end. Text properties are HTML-encoded
        /// here, so characters such as &lt; and &amp; show as text.
        /// </summary>
        private string GetValue() {
            var res = string.Empty;
            // Reading ContentProperties triggers the lazy lookup on first use.
            var p = ContentProperties;
            if (!string.IsNullOrEmpty(FieldKey) && p != null) {
                // Parsing ignores case. A key that names no FieldKey member throws
                // ArgumentException, which is not caught here.
                var fieldKey = (FieldKeyType)Enum.Parse(typeof(FieldKeyType), FieldKey.ToLower(), true);
                switch (fieldKey) {
                    case FieldKeyType.ContentName:
                        res = HttpUtility.HtmlEncode(p.ContentName);
                        break;
                    case FieldKeyType.Version:
                        res = p.Version.ToString();
                        break;
                    case FieldKeyType.FreeMeetingPlace:
                        res = HttpUtility.HtmlEncode(p.FreeMeetingPlace);
                        break;
                    case FieldKeyType.StatusEditor:
                        res = HttpUtility.HtmlEncode(p.EditorContentStatus);
                        break;
                    case FieldKeyType.StatusPublish:
                        res = HttpUtility.HtmlEncode(p.ContentStatus);
                        break;
                    case FieldKeyType.Classification:
                        res = HttpUtility.HtmlEncode(p.Classification);
                        break;
                    case FieldKeyType.Priority:
                        res = HttpUtility.HtmlEncode(p.PriorityName);
                        break;
                    case FieldKeyType.AppointmentType:
                        res = HttpUtility.HtmlEncode(p.AppointmentType);
                        break;
                    case FieldKeyType.InvitationType:
                        res = HttpUtility.HtmlEncode(p.InvitationType);
                        break;
                    case FieldKeyType.DeleteContent:
                        // These switch fields go through the yes/no overload.
                        res = ToString(p.SwitchDelete);
                        break;
                    case FieldKeyType.ArchiveCmd:
                        res = ToString(p.SwitchArchive);
                        break;
                    case FieldKeyType.ToDoClosedCmd:
                        res = ToString(p.SwitchToDoClosed);
                        break;
                    case FieldKeyType.DeleteExpired:
                        res = ToString(p.DeleteExpired);
                        break;
                    case FieldKeyType.DateToDoClosed:
                        // Date fields use the default format with time, so a value at midnight
                        // drops its time part and clears ExtendValue.
                        res = ToString(p.DateToDoClosed);
                        break;
                    case FieldKeyType.DateAppointmentFrom:
                        res = ToString(p.DateAppointmentFrom);
                        break;
                    case FieldKeyType.DateAppointmentTo:
                        res = ToString(p.DateAppointmentTo);
                        break;
                    case FieldKeyType.DatePropertyCreate:
                        res = ToString(p.DatePropertyCreate);
                        break;
                    case FieldKeyType.DLModContent:
                        res = ToString(p.DatePropertyLastModify);
                        break;
                    case FieldKeyType.DateModifyCmd:
                        res = ToString(p.DatePropertyLastModifyDisplay);
                        break;
                    case FieldKeyType.DocDate:
                        res = ToString(p.DateContent);
                        break;
                    case FieldKeyType.DateValidFrom:
                        res = ToString(p.DateValidFrom);
                        break;
                    case FieldKeyType.DateValidTo:
                        res = ToString(p.DateValidTo);
                        break;
                    case FieldKeyType.DateArchive:
                        res = ToString(p.DateArchive);
                        break;
                    case FieldKeyType.DateToDoBegin:
                        res = ToString(p.DateToDoBegin);
                        break;
                    case FieldKeyType.DateToDoEnd:
                        res = ToString(p.DateToDoEnd);
                        break;
                    case FieldKeyType.DeleteDate:
                        res = ToString(p.DateDelete);
                        break;
                    case FieldKeyType.Origin:
                        // List fields are joined through Utility.ToString; which overload applies
                        // depends on whether the property holds strings or contacts.
                        res = ToString(p.Origins);
                        break;
                    case FieldKeyType.OriginPending:
                        res = ToString(p.OriginsPending);
                        break;
                    case FieldKeyType.Type:
                        res = ToString(p.Types);
                        break;
                    case FieldKeyType.TypePending:
                        res = ToString(p.TypesPending);
                        break;
                    case FieldKeyType.Theme:
                        res = ToString(p.Themes);
                        break;
                    case FieldKeyType.ThemePending:
                        res = ToString(p.ThemesPending);
                        break;
                    case FieldKeyType.Tags:
                        res = ToString(p.Tags);
                        break;
                    case FieldKeyType.TagsPending:
                        res = ToString(p.TagsPending);
                        break;
                    case FieldKeyType.Projects:
                        res = ToString(p.Projects);
                        break;
                    case FieldKeyType.ProjectsPending:
                        res = ToString(p.ProjectsPending);
                        break;
                    case FieldKeyType.Dossier:
                        res = ToString(p.Dossier);
                        break;
                    case FieldKeyType.DossierPending:
                        res = ToString(p.DossierPending);
                        break;
                    case FieldKeyType.AuthorContact:
                        res = ToString(p.AuthorContacts);
                        break;
                    case FieldKeyType.MeetingPlace:
                        res = ToString(p.MeetingPlace);
                        break;
                    case FieldKeyType.UserGroupAccess:
                        res = ToString(p.UserGroupAccess);
                        break;
                    case FieldKeyType.AppointmentInvited:
                        res = ToString(p.AppointmentInvited);
                        break;
                    case FieldKeyType.AppointmentOptionals:
                        res = ToString(p.AppointmentOptionals);
                        break;
                }
            }

            // An empty value with ReturnSpanTagIfEmptyValue true gives Utility.SpanEmptyTag. With
            // it false, an empty value still renders ExtendValue alone.
            return string.IsNullOrEmpty(res) && ReturnSpanTagIfEmptyValue ? Utility.SpanEmptyTag : String.Format("{0}{1}", res, ExtendValue);
        }

        private string BuildControl() {
            return GetValue();
        }
        #endregion

        #region events
        /// <summary>
        /// Writes only the computed value, so the LiteralControl's Text is not rendered.
        /// </summary>
        protected override void Render(HtmlTextWriter writer) {
            writer.Write(BuildControl());
        }
        #endregion
    }
}
