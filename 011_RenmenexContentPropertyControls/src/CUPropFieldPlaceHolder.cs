/*
 * Holds child controls under one shared ContentProperties object, which children such as
 * CUPropFieldLabel read from their parent. When ObjId is set, the getter builds the properties
 * through Utility.CreateContentProperties. It takes the client, parent object and language ids
 * from its own properties, or from the direct parent control when those are zero. Otherwise it
 * borrows the properties of a BaseUserControl parent.
 */
using Renmenex.ContentProperty.Render.Domain;
using Renmenex.ContentUpdate;
using System.Web;
using System.Web.UI;
using Renmenex.ContentProperty.Render;
using Newtonsoft.Json;
using System.Web.UI.WebControls;

namespace Renmenex.ContentProperty.Controls
{
    public class CUPropFieldPlaceHolder : PlaceHolder
    {
        public int BaseClientId { get; set; }
        public int ObjParentId { get; set; }
        public int ObjId { get; set; }
        public int LanguageId { get; set; }

        private Render.Domain.ContentProperties _contentProperties;
        public Render.Domain.ContentProperties ContentProperties
        {
            get
            {
                if (_contentProperties == null)
                {
                    if (ObjId > 0)
                    {
                        // Each id is taken from this control only when it is positive. For
                        // example, BaseClientId 0 under a BaseUserControl whose BaseClientId is 7
                        // gives 7, while under a CUPage the id comes from the clientId query
                        // value.
                        var clientId = BaseClientId > 0 ? BaseClientId : Utility.GetClientIdFromParent(this.Parent);
                        var objParentId = ObjParentId > 0 ? ObjParentId : Utility.GetObjParentIdFromParent(this.Parent);
                        var languageId = LanguageId > 0 ? LanguageId : Utility.GetLanguageIdFromParent(this.Parent);
                        _contentProperties = Utility.CreateContentProperties(clientId, objParentId, ObjId, languageId);
                    }
                    else
                    {
                        if (Parent != null && (Parent is BaseUserControl))
                        {
                            var parentUserCtrl = (BaseUserControl)Parent;
                            _contentProperties = parentUserCtrl.ContentProperties;
                        }
                    }
                }
                return _contentProperties;
            }
        }
    }
}
