/*
 * Sets up a popup for editing how a selection group relates to others, driven entirely by query
 * values. "type" picks the tab and title, and "group" decides whether the group-relation block
 * shows. "outter" and "inner" preset the Or/And radio buttons. The code also builds two JavaScript
 * variable statements, isFirstGroup and persitanceOutter, for the page's script. The buttons call
 * client-side callbacks or close the window.
 */
using System;
using Renmenex.Labelling;

namespace Renmenex.Contact.UI.Address
{
	public partial class SelectionGroup : System.Web.UI.Page
	{
        public string isFirstGroup = "false";
        public string persitanceOutter = "";
        private int MaskLanguage;
        private Renmenex.Labelling.Labelling CULabelling;

		protected void Page_Load(object sender, EventArgs e)
		{
            // The UI language defaults to 0 when the identity lookup throws. It must be set before
            // CULabelling is built and Labelling runs.
            MaskLanguage = 0;
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            Labelling();

			if (Request.QueryString["type"] != null)
			{
				// "sub" and "topLite" set up the same view: a sub-group tab with only the
				// field-relation block.
				if (Request.QueryString["type"] == "sub")
				{
					MaskTabbar1.AddTab(CULabelling.getString("SubSelectionGroupLabel"), "");
					divGroupRelation.Visible = false;
                    divFieldRelation.Visible = true;
                    divGroupTitle.InnerText = CULabelling.getString("RelationsBetweenGroupsLabel");
				}
                else if (Request.QueryString["type"] == "topLite")
				{
					MaskTabbar1.AddTab(CULabelling.getString("SubSelectionGroupLabel"), "");
					divGroupRelation.Visible = false;
					divFieldRelation.Visible = true;
                    divGroupTitle.InnerText = CULabelling.getString("RelationsBetweenGroupsLabel");
				}
                else if (Request.QueryString["type"] == "top")
                {
                    // Only "top" marks this as the first group in the script variable below.
                    MaskTabbar1.AddTab(CULabelling.getString("SelectionsGroupLabel"), "");
                    divGroupTitle.InnerText = CULabelling.getString("RelationsSelectionLabel");
                    isFirstGroup = "true";
                }
			}

            // Becomes a script statement. For example, type=top gives "var isFirstGroup = true;",
            // and any other type gives "var isFirstGroup = false;".
            isFirstGroup = "var isFirstGroup = " + isFirstGroup + ";";

            int group = 0;
            // "group" overrides the visibility set by "type". A value of 1 shows both blocks, 0 or
            // 2 and up show only the field block, and negative values change nothing.
            if (Request.QueryString["group"] != null && int.TryParse(Request.QueryString["group"], out group))
            {
                if (group == 1)
                {
                    divGroupRelation.Visible = true;
                    divFieldRelation.Visible = true;
                }
                else if (group == 0 || group >= 2)
                {
                    divGroupRelation.Visible = false;
                    divFieldRelation.Visible = true;
                }
            }

			if (Request.QueryString["outter"] != null)
			{
				if (Request.QueryString["outter"] == "0")
				{
					GroupRelationOr.Checked = false;
					GroupRelationAnd.Checked = true;
				}
				else if (Request.QueryString["outter"] == "1")
				{
					GroupRelationOr.Checked = true;
					GroupRelationAnd.Checked = false;
				}

                int outter;
                // The value is parsed as an integer before it goes into the script, and is written
                // in invariant culture. For example, outter=1 gives " var persitanceOutter =1;". A
                // value that is not a number gives null.
                if (int.TryParse(Request.QueryString["outter"], out outter))
                {
                    persitanceOutter = " var persitanceOutter =" + outter.ToString(System.Globalization.CultureInfo.InvariantCulture) + ";";
                }
                else
                {
                    persitanceOutter = "var persitanceOutter = null";
                }
			}
            else
			{
				persitanceOutter = "var persitanceOutter = null";
			}

			if (Request.QueryString["inner"] != null)
			{
				if (Request.QueryString["inner"] == "0")
				{
					FieldRelationOr.Checked = false;
					FieldRelationAnd.Checked = true;
				}
				else if (Request.QueryString["inner"] == "1")
				{
					FieldRelationOr.Checked = true;
					FieldRelationAnd.Checked = false;
				}
			}

			string close = "javascript:window.close();";

			btnDelete.Attributes.Add("onclick", "Delete_Callback();");
			btnCancel.Attributes.Add("onclick", close);

            // For a new group there is nothing to delete. Cancel's onclick is replaced so that it
            // calls Cancel_Callback instead of closing the window.
            if (Request.QueryString["isnew"] != null && Request.QueryString["isnew"] == "true")
            {
                btnDelete.Visible = false;
                btnCancel.Attributes.Add("onclick", "Cancel_Callback();");
            }
		}

        private void Labelling()
        {
            GroupRelationLabel.Text = CULabelling.getString("RelationOutterLabel");
            FieldRelationLabel.Text = CULabelling.getString("RelationInnerLabel");
            GroupRelationOrLabel.Text = CULabelling.getString("OrLabel");
            GroupRelationAndLabel.Text = CULabelling.getString("AndLabel");
            FieldRelationOrLabel.Text = CULabelling.getString("OrLabel");
            FieldRelationAndLabel.Text = CULabelling.getString("AndLabel");
            btnSave.Value = CULabelling.getString("SaveButton");
            btnDelete.Value = CULabelling.getString("DeleteButton");
            btnCancel.Value = CULabelling.getString("CancelButton");
        }
	}
}
