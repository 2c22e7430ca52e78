namespace Renmenex.Contact.UI.Address {
    
    
    public partial class SendSMS {
        
        /// <summary>
        /// form1-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        
        /// <summary>
        /// TitleLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        
        /// <summary>
        /// TabBar1-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        
        /// <summary>
        /// sendsms-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl sendsms;
        
        /// <summary>
        /// TitlePartLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
        
        /// <summary>
        /// SentLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label SentLabel;
        
        /// <summary>
        /// catRepeater-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Repeater catRepeater;
        
        /// <summary>
        /// verbleibendeZeichenLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label verbleibendeZeichenLabel;
        
        /// <summary>
        /// smstext-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.TextBox smstext;
        
        /// <summary>
        /// SendButton-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Button SendButton;
        
        /// <summary>
        /// popup-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl popup;
        
        /// <summary>
        /// MessageLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label MessageLabel;
        
        /// <summary>
        /// OKButton-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Button OKButton;
        
        /// <summary>
        /// CancelButton-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Button CancelButton;
        
        /// <summary>
        /// properties-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl properties;
        
        /// <summary>
        /// InfoCodeLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label InfoCodeLabel;
        
        /// <summary>
        /// InfoCodeTextBox-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.TextBox InfoCodeTextBox;
        
        /// <summary>
        /// Anz1Label-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label Anz1Label;
        
        /// <summary>
        /// Anz1-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label Anz1;
        
        /// <summary>
        /// Anz2Label-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label Anz2Label;
        
        /// <summary>
        /// Anz2-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label Anz2;
        
        /// <summary>
        /// savecode-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Button savecode;
    }
}
