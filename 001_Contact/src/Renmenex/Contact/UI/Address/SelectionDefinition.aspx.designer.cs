namespace Renmenex.Contact.UI.Address {


    public partial class SelectionDefinition {
        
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
        /// lblMessage-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblMessage;
        
        /// <summary>
        /// FieldSetLegend-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl FieldSetLegend;
        
        /// <summary>
        /// grdDefinition-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.GridView grdDefinition;
        
        /// <summary>
        /// btnAddNew-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Button btnAddNew;
        
        /// <summary>
        /// pnlQuestion-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Panel pnlQuestion;
        
        /// <summary>
        /// spnDeleteTitleLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl spnDeleteTitleLabel;
        
        /// <summary>
        /// imgClose-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.ImageButton imgClose;
        
        /// <summary>
        /// lblDeleteQuestion-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblDeleteQuestion;
        
        /// <summary>
        /// btnYesDelete-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Button btnYesDelete;
        
        /// <summary>
        /// btnNoDelete-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Button btnNoDelete;
    }
}
