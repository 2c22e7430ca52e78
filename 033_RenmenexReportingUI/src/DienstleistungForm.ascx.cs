    /*
     * A user control for entering or editing a service type: its text, a description that a
     * client-side counter limits to 50 characters, and an active flag. LoadServicetype keeps the
     * record id in view state and fills the fields from a ServiceType. SaveButton_Click then
     * updates that id, or inserts a new record when no id is stored, clears the form and raises
     * SaveService so the hosting page can react. The labelling language is read on every load, but
     * captions and counter script are set only on the first request.
     */
    using System;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;
    using Renmenex.ContentUpdate;
    using Renmenex.Labelling;
    using Renmenex.Reporting;

    namespace Renmenex.Reporting.UI
    {
        public partial class DienstleistungsForm : System.Web.UI.UserControl
        {
            /// <summary>
            /// Lookup for captions, rebuilt on every Page_Load from MaskLanguage; Labelling() reads
            /// every caption through it.
            /// </summary>
            protected Renmenex.Labelling.Labelling CULabelling;
            protected int MaskLanguage;
            /// <summary>
            /// Backing delegate for SaveService; the explicit add and remove accessors only combine
            /// handlers into it and take them out.
            /// </summary>
            Delegates.ActionEventHandler ev_Save;

            public event Delegates.ActionEventHandler SaveService
            {
                add
                {
                    ev_Save += value;
                }
                remove
                {
                    ev_Save -= value; 
                }
            }

            protected void Page_Load(object sender, EventArgs e)
            {
                try
                {
                    // If reading the identity's UI language throws, the exception is swallowed and
                    // MaskLanguage keeps its current value, 0 on a fresh control.
                    MaskLanguage = ContentUpdate.Identity.UILanguageId;
                }
                catch
                {
                }
                CULabelling = new Renmenex.Labelling.Labelling(
                            MaskLanguage);

                // On postbacks the captions, counter text and script attributes are not set again;
                // the controls carry them through view state.
                if (!IsPostBack)
                {
                    Labelling();
                    // Both key events call the client TextCounter function with the description
                    // box id, the counter label id and the limit 50, so the count updates while
                    // typing.
                    DescriptionBox.Attributes["onkeydown"] = DescriptionBox.Attributes["onkeyup"] =
                        string.Format("TextCounter('{0}','{1}',{2})", DescriptionBox.ClientID, ZeichenCounter.ClientID, 50);
                    // An empty description starts with the whole allowance of 50.
                    ZeichenCounter.Text = "50";
                }
            }

            private void Labelling()
            {
                DLLabel.Text = CULabelling.getString("DienstleistungLabel");
                StatusLabel.Text = CULabelling.getString("StatusLabel");
                DescriptionLabel.Text = CULabelling.getString("DescriptionLabel");
                CancelButton.Text = CULabelling.getString("CancelButton");
                SaveButton.Text = CULabelling.getString("SaveButton");
                TitleLabel.InnerText = CULabelling.getString("DienstleistungerfassenLabel");
                ZeichenLabel.Text = CULabelling.getString("ZeichenLabel")+":";
                StatusCheckbox.Text = CULabelling.getString("ActiveLabel");
            }

            /// <summary>
            /// For an edit this must run before the save click, because the id stored in view state
            /// is what makes SaveButton_Click update instead of insert.
            /// </summary>
            public  void LoadServicetype(string id)
            {
                this.ViewState.Add("dl_id", id);

                ServiceType leistungTyp = new ServiceType(id);
                DLBox.Text = leistungTyp.Text;
                DescriptionBox.Text = leistungTyp.Description;
                StatusCheckbox.Checked = leistungTyp.Active;
                // Remaining characters; a 12-character description shows 38.
                ZeichenCounter.Text = (50 - leistungTyp.Description.Length).ToString();

            }

            protected void SaveButton_Click(object sender, EventArgs e)
            {
                // A missing or empty id means the form holds a new record.
                if (this.ViewState["dl_id"] != null && this.ViewState["dl_id"].ToString() != "")
                {
                    ServiceType.Update(this.ViewState["dl_id"], DLBox.Text, DescriptionBox.Text, StatusCheckbox.Checked);    
                }
                else
                {
                    ServiceType.Insert(DLBox.Text, DescriptionBox.Text, StatusCheckbox.Checked);    
                }
                
                // Clearing removes the id, so the next save inserts again.
                ClearForm();

                // The host is told with a null sender and null arguments, so handlers get no
                // detail about the saved record.
                ev_Save(null, null);
            }

            protected void CancelButton_Click(object sender, EventArgs e)
            {
                ClearForm();
            }

            /// <summary>
            /// Shared by save and cancel; the status box returns to checked, which is the default
            /// for a new entry.
            /// </summary>
            private  void ClearForm()
            {
                this.ViewState.Remove("dl_id");

                DLBox.Text = "";
                DescriptionBox.Text = "";
                StatusCheckbox.Checked = true; 
            }
        }
    }
