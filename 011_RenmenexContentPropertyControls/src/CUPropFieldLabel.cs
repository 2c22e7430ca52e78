/*
 * Renders a field label as HTML-encoded text. The label comes from a ContentProperties object that
 * the getter builds once and caches. It builds it from the object store when ObjId is set, and
 * otherwise takes it from the direct parent control when that parent is a BaseUserControl,
 * CUPropFieldPlaceHolder or CUPropFieldContactRepeater. Render reads that property, so the lookup
 * happens at render time, when Parent is set.
 */
using Renmenex.ContentProperty.Render.Domain;
using System.Web;
using Renmenex.ContentUpdate;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Renmenex.ContentProperty.Controls
{
    public class CUPropFieldLabel : LiteralControl
    {
        public string FieldKey { get; set; }
        public int ObjId { get; set; }
        public int LanguageId { get; set; }

        /// <summary>
        /// Cache for the resolved properties. It stays null when nothing resolves, and then every
        /// read of ContentProperties repeats the lookup.
        /// </summary>
        private Render.Domain.ContentProperties _contentProperties;
        public Render.Domain.ContentProperties ContentProperties
        {
            get
            {
                if (_contentProperties == null)
                {
                    if (ObjId > 0)
                    {
                        var obj = new Obj(ObjId);
                        obj.LanguageCode = LanguageId;
                        var clientId = 0;
                        // The content property id comes from the object's "ContentPropertyID"
                        // property and becomes ContentBasicId. Text that doesn't parse leaves it
                        // 0.
                        int.TryParse(obj.Properties["ContentPropertyID"].Value, out clientId);
                        _contentProperties = new Render.Domain.ContentProperties()
                        {
                            ObjId = ObjId,
                            LanguageId = LanguageId,
                            ContentBasicId = clientId
                        };
                    }
                    else
                    {
                        if (Parent != null)
                        {
                            // The BaseUserControl test uses is, so subclasses match. The two
                            // checks below compare exact types, so a subclass of the placeholder
                            // or repeater falls through and leaves the cache null.
                            if (Parent is BaseUserControl)
                            {
                                var parentUserCtrl = (BaseUserControl)Parent;
                                _contentProperties = parentUserCtrl.ContentProperties;
                            }
                            else if (Parent.GetType() == typeof(CUPropFieldPlaceHolder))
                            {
                                var parentCuPropFieldPlaceHolder = (CUPropFieldPlaceHolder)Parent;
                                _contentProperties = parentCuPropFieldPlaceHolder.ContentProperties;
                            }
                            else if (Parent.GetType() == typeof(CUPropFieldContactRepeater))
                            {
                                var parentCuPropFieldContactRepeater = (CUPropFieldContactRepeater)Parent;
                                _contentProperties = parentCuPropFieldContactRepeater.ContentProperties;
                            }
                        }
                    }
                }
                return _contentProperties;
            }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            // Without resolved properties the label falls back to Utility.DefaultLabel, e.g.
            // FieldKey "CoFi_Title" with language 2 gives "Title-2".
            var label = ContentProperties != null ? ContentProperties.Label(FieldKey) : Utility.DefaultLabel(this.FieldKey, LanguageId);
            // The text is encoded before writing because it goes straight into the HTML output.
            writer.Write(HttpUtility.HtmlEncode(label));
        }
    }
}
