namespace Renmenex.Contact.UI.Address {
    
    
    public partial class SelectionFieldDefinition {
        
        /// <summary>
        /// Head1-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        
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
        /// AddressControl1-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::Renmenex.Contact.UI.SelectionBasisControl AddressControl1;
    }
}
