namespace Renmenex.Contact.UI.Address {
    
    
    public partial class TopicAdmin {
        
        /// <summary>
        /// Head1-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        
        /// <summary>
        /// standard-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlForm standard;
        
        /// <summary>
        /// switchContent-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.PlaceHolder switchContent;
    }
}
