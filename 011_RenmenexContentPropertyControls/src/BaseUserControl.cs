/*
 * A user-control base that works out its object id and language from the parent control and builds
 * cached content properties from them. When ObjId and LanguageId are not set, they fall back to
 * one object from Utility.GetObj(Parent), which is cached and shared. ContentProperties reads both
 * values once.
 */
using System.Web;
using System.Web.UI;

namespace Renmenex.ContentProperty.Controls {
    public class BaseUserControl : UserControl {
        private int _languageId;
        private int _objId;
        private Renmenex.ContentUpdate.Obj _obj;
        private Renmenex.ContentProperty.Render.Domain.ContentProperties _contentProperties;

        #region properties

        public BaseUserControl() {
            BaseClientId = 0;
            ObjParentId = 0;
            _objId = 0;
            // int.MinValue marks the language as unresolved, because zero is kept as a resolved
            // value.
            _languageId = int.MinValue;
        }

        public int BaseClientId { get; set; }
        public int ObjParentId { get; set; }


        public int ObjId {
            get {
                if (_objId > 0)
                {
                    return _objId;
                }
                else {
                    var obj = GetObjByParentControl();
                    // If no object is found the id stays zero, so the lookup is tried again on the
                    // next read.
                    _objId = obj != null ? obj.Id : 0;
                    return _objId;
                }
            }
            set { _objId = value; }
        }

        public int LanguageId {
            get {
                if (_languageId >= 0) 
                {
                    return _languageId;
                }
                else {
                    var obj = GetObjByParentControl();
                    // Unlike ObjId, a missing object stores 0 here, which counts as resolved and
                    // stops further lookups.
                    _languageId = obj != null ? obj.LanguageCode : 0;
                    return _languageId;
                }
            }
            set { _languageId = value; }
        }

        public Renmenex.ContentProperty.Render.Domain.ContentProperties ContentProperties {
            get {
                // Built only once, so later changes to the ids do not affect the cached value.
                return _contentProperties ?? (_contentProperties = Utility.CreateContentProperties(BaseClientId, ObjParentId, ObjId, LanguageId));
            }
        }
        #endregion

        #region functions
        private Renmenex.ContentUpdate.Obj GetObjByParentControl() {
            if (_obj == null) { _obj = Utility.GetObj(Parent); }
            return _obj;
        }
        #endregion
    }
}
