/*
 * A generic Repeater base that finds the content properties of an object, lets subclasses supply a
 * typed item list, and binds that list during PreRender. ContentProperties is resolved lazily,
 * from explicit ids or from the parent control, and subclasses read it in GetDataSource.
 * SortAndTakeItems orders items by reflected property values from a comma-separated sort string
 * and then caps the count, using CorrectSortExpression and GetPropertyValue for each term.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Web.UI.WebControls;

namespace Renmenex.ContentProperty.Controls {
    public class BaseRepeaterControl<T> : Repeater {
        #region Properties
        private Renmenex.ContentProperty.Render.Domain.ContentProperties _contentProperties;

        public string FieldKey { get; set; }
        public int MaxItem { get; set; }
        public string SortExpressions { get; set; }
        public int BaseClientId { get; set; }
        public int ObjParentId { get; set; }
        public int ObjId { get; set; }
        public int LanguageId { get; set; }

        /// <summary>
        /// Resolved lazily and cached once it is non-null. With ObjId above zero, each id that is
        /// zero or below is taken from the parent through Utility. Otherwise the value is borrowed
        /// from a BaseUserControl parent or from a parent whose exact type is
        /// CUPropFieldPlaceHolder. A null result is not cached, so the lookup runs again on each
        /// access.
        /// </summary>
        public Renmenex.ContentProperty.Render.Domain.ContentProperties ContentProperties {
            get {
                if (_contentProperties == null) {
                    if (ObjId > 0) {
                        var clientId = BaseClientId > 0 ? BaseClientId : Utility.GetClientIdFromParent(Parent);
                        var parentId = ObjParentId > 0 ? ObjParentId : Utility.GetObjParentIdFromParent(Parent);
                        var languageId = LanguageId > 0 ? LanguageId : Utility.GetLanguageIdFromParent(Parent);

                        _contentProperties = Utility.CreateContentProperties(clientId, parentId, ObjId, languageId);
                    }
                    else {
                        if (Parent != null) {
                            // Matches any parent that is a BaseUserControl, including a deeper
                            // subclass.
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

        #region Functions
        public virtual List<T> GetDataSource() {
            return new List<T>();
        }

        public virtual PropertyInfo GetProperty(object obj, string property) {
            return obj == null ? null : obj.GetType().GetProperty(property, BindingFlags.IgnoreCase | BindingFlags.Public | BindingFlags.Instance);
        }

        /// <summary>
        /// Returns null both when the property is missing and when its value is null, so callers
        /// cannot tell the two cases apart.
        /// </summary>
        public virtual object GetPropertyValue(object obj, string property) {
            var p = GetProperty(obj, property);
            return p != null ? p.GetValue(obj, null) : null;
        }

        /// <summary>
        /// Collapses runs of spaces and trims, so "  Name    DESC " becomes "Name DESC". Null or
        /// empty input is returned unchanged. Only the space character splits, so a tab stays
        /// inside a token.
        /// </summary>
        public virtual string CorrectSortExpression(string val) {
            if (string.IsNullOrEmpty(val))
                return val;

            var temp = val.Trim()
                .Split(' ')
                .Select(t => t.Trim())
                .Where(item => !string.IsNullOrEmpty(item))
                .Aggregate("", (current, item) => string.Format("{0} {1}", current, item))
                .Trim();

            return temp;
        }

        /// <summary>
        /// Each comma-separated term is "Column [Direction]". The first usable column starts an
        /// OrderBy and later ones add ThenBy. A column counts only if the first item's value for it
        /// is non-null, so "Name asc, Missing, Date desc" orders by Name and then by Date
        /// descending. Keys are compared as object, so property values must be mutually comparable.
        /// With no usable column the input list is returned as is, and a maxItem of zero or less
        /// applies no limit.
        /// </summary>
        public List<T> SortAndTakeItems(List<T> contacts, string sortExpressions, int maxItem) {
            var rs = contacts;

            if (contacts != null && contacts.Any() && !string.IsNullOrEmpty(sortExpressions)) {
                IOrderedEnumerable<T> res = null;
                var exps = sortExpressions.Split(',');

                var i = 1;
                foreach (var exp in exps) {
                    var value = CorrectSortExpression(exp).Split(' ');
                    var column = value.Length != 0 ? value[0].Trim() : "";
                    var sortDirection = value.Length > 1 ? value[1].Trim() : "";

                    if (!string.IsNullOrEmpty(column) && GetPropertyValue(contacts[0], column) != null) {
                        if (i == 1) {
                            res = Utility.IsSortAscending(sortDirection) ? contacts.OrderBy(c => GetPropertyValue(c, column)) : contacts.OrderByDescending(c => GetPropertyValue(c, column));
                            i++;
                        }
                        else {
                            if (res != null)
                                res = Utility.IsSortAscending(sortDirection) ? res.ThenBy(c => GetPropertyValue(c, column)) : res.ThenByDescending(c => GetPropertyValue(c, column));
                        }
                    }
                }

                if (res != null)
                    rs = res.Select(c => c).ToList();
            }

            return rs == null || maxItem <= 0 ? rs : rs.Take(maxItem).ToList();
        }
        #endregion

        #region Event Handlers
        protected override void OnPreRender(EventArgs e) {
            base.OnPreRender(e);

            var ds = GetDataSource();
            // Binding happens only when the subclass returns items; with none, the repeater is not
            // data-bound.
            if (ds != null && ds.Any()) {
                DataSource = GetDataSource();
                DataBind();
            }
        }
        #endregion
    }
}
