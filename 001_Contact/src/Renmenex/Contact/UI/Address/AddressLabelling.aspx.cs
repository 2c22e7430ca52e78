/*
 * Sets the page title from the "AddressLabellingLabel" string. Page_Load reads the interface
 * language id from Identity, keeps "0" when that read throws, and looks the string up through a
 * Labelling built for that language.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using Renmenex.Contact.UI.Address.controls;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Contact.UI.Address
{
	public partial class AddressLabelling : System.Web.UI.Page		
    {
        #region fields

        protected Renmenex.Labelling.Labelling CULabelling;
        protected string MaskLanguage;

        #endregion

        #region control event handling

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Preset so that a failing Identity read still leaves a value Convert.ToInt32 can
            // parse.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            TitleLabel.InnerText = CULabelling.getString("AddressLabellingLabel");

        }
        #endregion

        #region Web Form Designer generated code
        /// <summary>
        /// InitializeComponent runs before base.OnInit, the order the designer code expects.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        ///		Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf nicht
        ///		mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {

        }
        #endregion
	}
}
