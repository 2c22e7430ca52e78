/*
 * Builds the HTML that puts a rich-text editor on an admin page, and holds the editor contents in
 * session state. Each builder writes a hidden input named after the editor and a hidden input
 * whose id is "Target" plus that name. It then writes an iframe that loads the editing page and a
 * script line that adds the name to a page-level JavaScript array. Wysiwyg10Editor puts the editor
 * name in the iframe URL as wname. product_wysiwyg10 uses that value to choose which
 * session-backed property below supplies the starting text.
 */
using System;
using System.Web;

namespace Renmenex.ProductAdmin {
    public class HelperWysiwyg {
        /// <summary>
        /// The result is built in this order: two hidden inputs, four toolbar lists of links that
        /// call client-side functions with the editor name, the iframe, then the registration
        /// script.
        /// </summary>
        public static string Editor(string name, string target, string currentValue) {

            System.Text.StringBuilder s = new System.Text.StringBuilder();
            string height = Product.Utility.GetSettingValue("PROD_wysiwyg_height");
            string width = Product.Utility.GetSettingValue("PROD_wysiwyg_width");

            int i = 0;
            // TryParse only checks that the setting is a whole number; the parsed value in i is
            // thrown away and the original string is used. For example, "200" stays "200", while
            // an empty, missing or non-numeric value such as "abc" becomes "160". Width falls back
            // to "380" in the same way.
            if (height == "" || !int.TryParse(height, out i)) height = "160";
            if (width == "" || !int.TryParse(width, out i)) width = "380";
            string EditURL = "../product_wysiwyg.aspx";


            s.Append("\r\n<input type=\"hidden\" name=\"" + name + "\"  >\r\n");
            // For an editor named "wDesc" this gives the id TargetwDesc. The iframe below gets the
            // name TargetwDesc and the id EditorwDesc, so client script can find all three from
            // the editor name alone.
            s.Append("\r\n<input type=\"hidden\" id=\"Target" + name + "\"  value=\"" + target + "\" >\r\n");
            s.Append("<ol class=\"wysiwyg\" >\r\n");
            // TabIndex values run from 100 to 112 across the toolbar, so keyboard focus moves
            // through the buttons in the order they are shown.
            s.Append("<li><a href=\"javascript:doFormat('" + name + "','Cut')\" TabIndex=\"100\" title=\"Ausschneiden\" ><img  border=\"0\" src=\"../img/cut.gif\" alt=\"Ausschneiden\" /></a></li>\r\n");
            s.Append("<li><a href=\"javascript:doFormat('" + name + "','Copy')\" TabIndex=\"101\" title=\"Kopieren\" ><img border=\"0\" src=\"../img/copy.gif\" alt=\"Kopieren\" ></a></li>\r\n");
            s.Append("<li><a href=\"javascript:doFormat('" + name + "','Paste')\" TabIndex=\"102\" title=\"Einfügen\" ><img border=\"0\" src=\"../img/paste.gif\" alt=\"Einfügen\" ></a></li>\r\n");
            s.Append("</ol>\r\n");


            s.Append("<ol class=\"wysiwyg\" >\r\n");
            s.Append("<li><a href=\"javascript:doFormat('" + name + "','Bold')\" TabIndex=\"103\" title=\"Fett\" ><img border=\"0\" src=\"../img/bold.gif\" alt=\"Fett\" ></a></li>\r\n");
            s.Append("<li><a href=\"javascript:doFormat('" + name + "','Italic')\" TabIndex=\"104\" title=\"Kursiv\" ><img border=\"0\" src=\"../img/italic.gif\" alt=\"Kursiv\" ></a></li>\r\n");
            s.Append("<li><a href=\"javascript:doFormat('" + name + "','Underline')\" TabIndex=\"105\" title=\"Unterstreichen\" ><img border=\"0\" src=\"../img/underline.gif\" alt=\"Unterstreichen\" ></a></li>\r\n");
            s.Append("</ol>\r\n");

            s.Append("<ol class=\"wysiwyg\" >\r\n");
            s.Append("<li><a href=\"javascript:doFormat('" + name + "','InsertUnorderedList')\" TabIndex=\"109\" title=\"Liste\" ><img border=\"0\" src=\"../img/ul.gif\" alt=\"Liste\" ></a></li>\r\n");
            s.Append("<li><a href=\"javascript:doFormat('" + name + "','InsertOrderedList')\" TabIndex=\"110\" title=\"Aufzählungs Liste\" ><img border=\"0\" src=\"../img/ol.gif\" alt=\"Aufzählungs Liste\" ></a></li>\r\n");
            s.Append("<li><a href=\"javascript:LinkWindow2('" + name + "')\" TabIndex=\"111\" title=\"Hyperlink\" ><img border=\"0\" src=\"../img/link.gif\" alt=\"Hyperlink\" ></a></li>\r\n");
            s.Append("</ol>\r\n");

            s.Append("<ol class=\"wysiwyg\" >\r\n");
            s.Append("<li><a href=\"javascript:RemoveFormat('" + name + "')\" TabIndex=\"112\" title=\"Formatierungen entfernen\" ><img border=\"0\" src=\"../img/remform.gif\" alt=\"Formatierungen entfernen\" ></a></li>\r\n");
            s.Append("</ol>\r\n");

            // Box Editor
            s.Append("<iframe frameborder=\"0\" width=\"" + width + "\" height=\"" + height + "\" name=\"Target" + name + "\" id=\"Editor" + name + "\"  src=\"" + EditURL + "?timing=" + System.DateTime.Now.Millisecond.ToString() + "\"></iframe>\r\n");

            // Adds this editor's name to wysiwygArray. The array must already be declared on the
            // page before this markup, or the script throws a reference error.
            s.Append("<script type=\"text/javascript\"> wysiwygArray[wysiwygArray.length]= '" + name + "'; \r\n");
            s.Append("</script>\r\n");

            return s.ToString();
        }

        /// <summary>
        /// Works like Editor but has no toolbar. The size, language code and editor name go to
        /// product_wysiwyg10.aspx in the query string, and that page sizes and fills its own editor
        /// from them.
        /// </summary>
        public static string Wysiwyg10Editor(int lang, string name, string target) {

            System.Text.StringBuilder s = new System.Text.StringBuilder();
            string height = Product.Utility.GetSettingValue("PROD_wysiwyg_height");
            string width = Product.Utility.GetSettingValue("PROD_wysiwyg_width");

            int i = 0;
            if (height == "" || !int.TryParse(height, out i)) height = "160";
            if (width == "" || !int.TryParse(width, out i)) width = "380";

            string EditURL = "../product_wysiwyg10.aspx?w={0}&h={1}&Lang={2}&wname={3}&timing={4}";
            // With width "380", height "160", lang 3, name "wDesc" and a current millisecond of
            // 42, this gives "../product_wysiwyg10.aspx?w=380&h=160&Lang=3&wname=wDesc&timing=42".
            // The timing value is always in the range 0 to 999.
            EditURL = string.Format(EditURL, width, height, lang, name, System.DateTime.Now.Millisecond);

            s.Append("\r\n<input type=\"hidden\" name=\"" + name + "\"  >\r\n");
            s.Append("\r\n<input type=\"hidden\" id=\"Target" + name + "\"  value=\"" + target + "\" >\r\n");

            // Box Editor
            s.Append("<iframe style='border:0px' frameborder=\"0\" width=\"" + width + "\" height=\"" + height + "\" name=\"Target" + name + "\" id=\"Editor" + name + "\"  src=\"" + EditURL + "\"></iframe>\r\n");

            // Uses its own array, wysiwyg10Array, so editors of this kind are listed apart from
            // those made by Editor.
            s.Append("<script type=\"text/javascript\"> wysiwyg10Array[wysiwyg10Array.length]= '" + name + "'; \r\n");
            s.Append("</script>\r\n");

            return s.ToString();
        }



        /// <summary>
        /// Session slot read by product_wysiwyg10 when wname is "wDesc". The getter returns "" when
        /// the key is missing or holds a non-string. Both accessors need a current HTTP request
        /// with session state.
        /// </summary>
        public static string ProductDescription {
            get {
                string data = HttpContext.Current.Session["Wysiwyg_wDesc_Product_Data"] as string;
                return data ?? "";
            }
            set {
                HttpContext.Current.Session["Wysiwyg_wDesc_Product_Data"] = value;
            }

        }
        /// <summary>
        /// Same pattern, read when wname is "wTechDesc".
        /// </summary>
        public static string ProductTechnicalDescription {
            get {
                string data = HttpContext.Current.Session["Wysiwyg_wTechDesc_Product_Data"] as string;
                return data ?? "";
            }
            set {
                HttpContext.Current.Session["Wysiwyg_wTechDesc_Product_Data"] = value;
            }

        }
        /// <summary>
        /// Same pattern, read when wname is "wUsage".
        /// </summary>
        public static string ProductUsage {
            get {
                string data = HttpContext.Current.Session["Wysiwyg_wUsage_Product_Data"] as string;
                return data ?? "";
            }
            set {
                HttpContext.Current.Session["Wysiwyg_wUsage_Product_Data"] = value;
            }

        }
        /// <summary>
        /// Same pattern, read when wname is "wAdvantages".
        /// </summary>
        public static string ProductAdvantages {
            get {
                string data = HttpContext.Current.Session["Wysiwyg_wAdvantages_Product_Data"] as string;
                return data ?? "";
            }
            set {
                HttpContext.Current.Session["Wysiwyg_wAdvantages_Product_Data"] = value;
            }

        }
        /// <summary>
        /// Same pattern, read when wname is "wArticleDesc"; its key is the only one that ends in
        /// Article_Data instead of Product_Data.
        /// </summary>
        public static string ArticleDescription {
            get {
                string data = HttpContext.Current.Session["Wysiwyg_wArticleDesc_Article_Data"] as string;
                return data ?? "";
            }
            set {
                HttpContext.Current.Session["Wysiwyg_wArticleDesc_Article_Data"] = value;
            }

        }


    }
}
