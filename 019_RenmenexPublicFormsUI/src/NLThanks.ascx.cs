/*
 * Loads a named content container in the form's language and shows its normal text, or its message
 * text when the "er" query value is non-empty, then redirects if the container holds a non-empty
 * redirect URL.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
	public class NLThanks : System.Web.UI.UserControl
	{
		protected Renmenex.ContentUpdate.Field CULabelling;
		/// <summary>
		/// Together with FormLang, this selects the content that Page_Load loads, so both must be
		/// set before it runs.
		/// </summary>
		public string ContainerName;
		public int FormLang;
		protected System.Web.UI.HtmlControls.HtmlGenericControl TextLabel;
		private Utility Utility = new Utility();

		protected void Page_Load(object sender, System.EventArgs e)
		{
			CULabelling = new Renmenex.ContentUpdate.Field();
			CULabelling.LanguageCode = FormLang;
			CULabelling.LoadByName(ContainerName);

			//Check for errorpage
			if (Utility.GetQueryString("er", "") != "")
			{
				// Any non-empty "er" value, whatever it holds, selects this text instead of
				// TextLabel.
				TextLabel.InnerHtml = CULabelling.Fields["MessageLabel"].Value;
			}
			else
			{
				TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
			}

			//Check if there is a redirecturl, if so redirect
			if (CULabelling.Fields["RedirectURL"].Value != string.Empty)
				Response.Redirect(CULabelling.Fields["RedirectURL"].Value);
		}
	}
}
