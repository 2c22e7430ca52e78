namespace Renmenex.Contact.UI.Address {
    
    
    public partial class SelectionGroup {
        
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
        /// MaskTabbar1-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::Renmenex.ContentUpdate.UI.EditorControls.TabBar MaskTabbar1;
        
        /// <summary>
        /// divGroups-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divGroups;
        
        /// <summary>
        /// divGroupTitle-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divGroupTitle;
        
        /// <summary>
        /// divGroupRelation-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divGroupRelation;
        
        /// <summary>
        /// GroupRelationLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label GroupRelationLabel;
        
        /// <summary>
        /// GroupRelationOrLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label GroupRelationOrLabel;
        
        /// <summary>
        /// GroupRelationOr-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlInputRadioButton GroupRelationOr;
        
        /// <summary>
        /// GroupRelationAndLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label GroupRelationAndLabel;
        
        /// <summary>
        /// GroupRelationAnd-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlInputRadioButton GroupRelationAnd;
        
        /// <summary>
        /// divFieldRelation-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divFieldRelation;
        
        /// <summary>
        /// FieldRelationLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label FieldRelationLabel;
        
        /// <summary>
        /// FieldRelationOrLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label FieldRelationOrLabel;
        
        /// <summary>
        /// FieldRelationOr-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlInputRadioButton FieldRelationOr;
        
        /// <summary>
        /// FieldRelationAndLabel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.WebControls.Label FieldRelationAndLabel;
        
        /// <summary>
        /// FieldRelationAnd-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlInputRadioButton FieldRelationAnd;
        
        /// <summary>
        /// btnSave-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlInputButton btnSave;
        
        /// <summary>
        /// btnDelete-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlInputButton btnDelete;
        
        /// <summary>
        /// btnCancel-Steuerelement.
        /// </summary>
        /// <remarks>
        /// Automatisch generiertes Feld.
        /// Um den Wert zu ändern, legen Sie das Feld "Modifizieren" im Designer fest.
        /// </remarks>
        protected global::System.Web.UI.HtmlControls.HtmlInputButton btnCancel;
    }
}
