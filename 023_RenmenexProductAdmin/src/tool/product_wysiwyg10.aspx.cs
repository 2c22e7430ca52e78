/*
 * Page loaded in the iframe that HelperWysiwyg.Wysiwyg10Editor writes. It reads w, h, Lang, wname
 * and readonly from the query string to set up a FreeTextBox. The starting text comes from the
 * HelperWysiwyg session property picked by wname, and is then changed in different ways for
 * Firefox and Safari than for other browsers. The support-file folder and the design-mode CSS are
 * set as absolute URLs built from the current request URL.
 */
using System;
using System.ComponentModel;
using Renmenex.Labelling;

namespace Renmenex.ProductAdmin.tool
{
	public class product_wysiwyg10 : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlHead Head1;
		protected System.Web.UI.HtmlControls.HtmlForm Form1;
		protected Renmenex.MultiText.FreeTextBox FreeTextBox1;
		private Renmenex.Labelling.Labelling CULabelling;
        protected string CutCopyMessage;
        protected string CutCopyMessage2;
        protected string ConfirmDeleteFormatMessage;
        protected string PasteMessage;
        protected string SafariPasteMessage;
		protected int LanguageCode;

		protected void Page_Load(object sender, System.EventArgs e)
		{
			int interfaceLang = 0;
			int w = 0;
			int h = 0;

			try
			{
				// If the UI language cannot be read, the error is swallowed and labels use
				// language 0.
				interfaceLang = ContentUpdate.Identity.UILanguageId;
			}
			catch
			{
			}
			
			CULabelling = new Renmenex.Labelling.Labelling(interfaceLang);
            CutCopyMessage = CULabelling.getString("CopyCutMessageLabel");
            CutCopyMessage2 = CULabelling.getString("CopyCutMessageLabel2");
            PasteMessage = CULabelling.getString("PasteMessageLabel");
            SafariPasteMessage = CULabelling.getString("SafariPasteMessageLabel");
			ConfirmDeleteFormatMessage = CULabelling.getString("ConfirmDeleteFormatMessage");

			// A missing or non-numeric size parses to 0, and that 0 is passed to the editor.
			Int32.TryParse(Request.QueryString["w"], out w);
			Int32.TryParse(Request.QueryString["h"], out h);
			if(! Int32.TryParse(Request.QueryString["Lang"], out LanguageCode) )
			{
				LanguageCode = 0;
			}
			// 1 gives French, 2 Italian and 3 English. Any other value, including a failed parse,
			// gives German.
			switch(LanguageCode) 
			{
			case 1: FreeTextBox1.Language = "fr-FR"; break;
			case 2: FreeTextBox1.Language = "it-IT"; break;
			case 3: FreeTextBox1.Language = "en-US"; break;
			default: FreeTextBox1.Language = "de-DE"; break;
			}
		
			FreeTextBox1.Width = w;
			FreeTextBox1.Height = h;

			// Read-only is set only when readonly equals "true", ignoring case; any other value
			// leaves the editor's default.
			if( !String.IsNullOrEmpty( Request.QueryString["readonly"] )
				&& Request.QueryString["readonly"].Equals("true", StringComparison.OrdinalIgnoreCase) )
			{
				FreeTextBox1.ReadOnly = true;
			}
			
			FreeTextBox1.Text = GetData();
			

			// Matches only a browser name of exactly "firefox", ignoring case. It rewrites em and
			// strong tags into i and b tags.
			if ("firefox".Equals(Request.Browser.Browser.ToLower()))
			{
				FreeTextBox1.Text = ChangeTags(FreeTextBox1.Text);
			}

            // This test is case-sensitive and matches on a substring, unlike the Firefox test
            // above.
            if (Request.Browser.Browser.IndexOf("Firefox") >= 0
                || Request.Browser.Browser.IndexOf("Safari") >= 0)
            {

                if (String.IsNullOrEmpty(FreeTextBox1.Text))
                {
                    // Empty content is replaced with a paragraph holding a trailing break, so the
                    // editor starts with a paragraph; the paragraph's id is removeme.
                    FreeTextBox1.Text = "<p id='removeme'><br class=\"trailing\"/></p>";
                }
                else
                {

                    // Content with no "<p>" anywhere is wrapped in the same removeme paragraph
                    // after EditorFirefoxCompat runs on it.
                    if (FreeTextBox1.Text.IndexOf("<p>") < 0)
                    {
                        FreeTextBox1.Text = "<p id='removeme'>" + ContentUpdate.Utility.EditorFirefoxCompat(FreeTextBox1.Text) + "</p>";
                    }

                    FreeTextBox1.Text = ContentUpdate.UtilWysiwyg.LinkSafeOutput(FreeTextBox1.Text, false);

                }

                // This is an exact string match, so content that differs in any way, including
                // whitespace, is left as it is.
                if (FreeTextBox1.Text == "<p><strong><br/></strong></p>")
                {
                    FreeTextBox1.Text = "<p id='removeme'><br class=\"trailing\"/></p>";
                }
            }
            else
            {
                if (String.IsNullOrEmpty(FreeTextBox1.Text))
                {
                    // Other browsers get a single space instead of empty content.
                    FreeTextBox1.Text = " ";
                }
                else
                {
                    // Other browsers call LinkSafeOutput with true and then also run
                    // LinkTitleEncode; the Firefox and Safari branch passes false and skips title
                    // encoding.
                    FreeTextBox1.Text = ContentUpdate.UtilWysiwyg.LinkSafeOutput(FreeTextBox1.Text, true);
                    FreeTextBox1.Text = ContentUpdate.UtilWysiwyg.LinkTitleEncode(FreeTextBox1.Text);

                }
            }

            FreeTextBox1.EnableHtmlMode = false;
			FreeTextBox1.SupportFolder = GetSupportFolder();
			FreeTextBox1.DesignModeCss = GetCssFolder();

		}


		protected string GetSupportFolder()
		{
			string spFolder = "{0}{1}{2}img/wysiwyg10/";
			string scheme = "";
			if(Request.Url.Scheme == Uri.UriSchemeHttp)
			{
				scheme = "http://";
			}
			else if(Request.Url.Scheme == Uri.UriSchemeHttps)
			{
				scheme = "https://";
			}

			string port = "";
			if(!Request.Url.IsDefaultPort)
			{
				port = ":" + Request.Url.Port.ToString();
			}

			string authority = Request.Url.Host + port;

			// Replace is case-sensitive, so the page name is removed only when the request path
			// spells it exactly this way.
			string pathTo = Page.Request.Path.Replace("product_wysiwyg10.aspx", "");
			spFolder = String.Format(spFolder, scheme, authority, pathTo);

			return spFolder;

		}

		/// <summary>
		/// Builds the URL the same way as GetSupportFolder but ends in css/wysiwyg10.css.
		/// </summary>
		protected string GetCssFolder()
		{
			string spFolder = "{0}{1}{2}css/wysiwyg10.css";
			string scheme = "";
			if(Request.Url.Scheme == Uri.UriSchemeHttp)
			{
				scheme = "http://";
			}
			else if(Request.Url.Scheme == Uri.UriSchemeHttps)
			{
				scheme = "https://";
			}

			string port = "";
			if(!Request.Url.IsDefaultPort)
			{
				port = ":" + Request.Url.Port.ToString();
			}

			string authority = Request.Url.Host + port;

			string pathTo = Page.Request.Path.Replace("product_wysiwyg10.aspx", "");
			spFolder = String.Format(spFolder, scheme, authority, pathTo);

			return spFolder;

		}

        /// <summary>
        /// Null or empty input is returned unchanged. Only the exact lower-case tags with no
        /// attributes are replaced.
        /// </summary>
        private string ChangeTags(string s)
        {
            if(String.IsNullOrEmpty(s))
            {
                return s;
            }
            return s.Replace("<em>", "<i>").Replace("</em>", "</i>").Replace("<strong>", "<b>").Replace("</strong>", "</b>");     
        }

		/// <summary>
		/// wname must match one of five names exactly, including case. A missing or unknown name
		/// gives "", so the editor starts empty.
		/// </summary>
		private string GetData()
		{
			string wname = Request.QueryString["wname"];
			if(String.IsNullOrEmpty(wname))
			{
				return "";
			}

			if(wname.Equals("wDesc"))
			{
				return HelperWysiwyg.ProductDescription;
			}
			else if (wname.Equals("wTechDesc"))
			{
                return HelperWysiwyg.ProductTechnicalDescription;
			}
			else if (wname.Equals("wUsage"))
			{
                return HelperWysiwyg.ProductUsage;
			}
			else if (wname.Equals("wAdvantages"))
			{
                return HelperWysiwyg.ProductAdvantages;
			}
            else if (wname.Equals("wArticleDesc"))
            {
                return HelperWysiwyg.ArticleDescription;
            }
			else 
			{
				return "";
			}


		}
	}
}
