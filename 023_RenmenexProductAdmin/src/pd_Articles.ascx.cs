/*
 * Edits the articles of the product open on the ProductDetails page, using a grid of articles and
 * a form for one article. On the first request, Page_Load labels the controls and binds the grid
 * through Reload. It then opens the article named by the detaid query value, opens a blank new
 * article for a negative value, or hides the form; the msg value picks the notice. Row clicks, the
 * new button, the delete button and Save do not change the form in place: they hand an article id
 * and a message code to Utility.Redirect. Clear, Save, Reload and IsValidate make up the
 * ICooperate side, and Save and IsValidate depend on whether ulInput is visible.
 */
using System;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Product;

namespace Renmenex.ProductAdmin
{
    /// <summary>
    /// Sub tab 3 of ProductDetails (controls/pd_Articles.ascx): the product's articles in their order. A row opens
    /// its article ("detaid", -1 a new one) with number, name, description (a product_wysiwyg10 editor named
    /// wArticleDesc) and position in the data language; the page's save button stores it.
    /// </summary>
    public class pd_Articles : UserControl, ICooperate
    {
        protected Label lblMessage;
        protected Button btnNewEntry;
        protected HtmlGenericControl ulInput;
        protected HiddenField hfArticleID;
        protected Literal ltArticleNr;
        protected TextBox txtArticleNr;
        protected RequiredFieldValidator rfvArticleNr;
        protected Literal ltArticleName;
        protected TextBox txtArticleName;
        protected Literal ltActive;
        protected CheckBox cbActive;
        protected Literal ltDescription;
        protected Literal ltDescriptionEditor;
        protected Literal ltPosition;
        protected TextBox txtPosition;
        protected Button btnDelete;
        protected GridView gvArticles;

        /// <summary>
        /// Assigned in Page_Load on the first request only.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
                btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
                btnDelete.Text = CULabelling.getString("PROD_Delete");
                ltArticleNr.Text = CULabelling.getString("PROD_ArticleNr");
                ltArticleName.Text = CULabelling.getString("PROD_ArticleName");
                ltActive.Text = CULabelling.getString("PROD_Active");
                ltDescription.Text = CULabelling.getString("PROD_Description");
                ltPosition.Text = CULabelling.getString("PROD_Position");
                rfvArticleNr.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
                gvArticles.Columns[0].HeaderText = CULabelling.getString("PROD_Pos");
                gvArticles.Columns[1].HeaderText = CULabelling.getString("PROD_ArticleNr");
                gvArticles.Columns[2].HeaderText = CULabelling.getString("PROD_ArticleName");
                // A new article needs a stored product to belong to, so the button stays off while
                // _ProductId is 0 or less.
                btnNewEntry.Enabled = ((ProductDetails)Page)._ProductId > 0;
                // Reload has to run before detaid is handled, because a new article takes its
                // position from the number of rows already bound.
                Reload();

                int id = 0;
                // A missing or non-numeric detaid leaves id at 0, which ends in Clear and a hidden
                // form.
                int.TryParse(Request.QueryString["detaid"], out id);
                Model_PROD_base_Article article = new Model_PROD_base_Article();
                article.__fk_language_id = ((ProductDetails)Page)._LanguageID;
                // An id above 0 whose _Read fails falls through to Clear instead of showing an
                // empty form.
                if (id > 0 && article._Read(id))
                    ShowArticle(article);
                else if (id < 0)
                {
                    article.__active = true;
                    // The new article goes to the end of the list: with three rows bound it gets
                    // position 4.
                    article.__position = gvArticles.Rows.Count + 1;
                    ShowArticle(article);
                }
                else
                    Clear();

                // A missing msg becomes an empty string, and the match ignores case. An "ok"
                // without a positive id shows no text.
                switch ((Request.QueryString["msg"] ?? "").ToLower())
                {
                    case "ok":
                        if (id > 0)
                            lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + id + " " + CULabelling.getString("PROD_SavedSuccessfully");
                        break;
                    case "delete":
                        lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                        break;
                    case "error":
                        lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
                        break;
                }
            }
        }

        protected void btnNewEntry_Click(object sender, EventArgs e)
        {
            Utility.Redirect(Page, "-1", "");
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            Model_PROD_base_Article article = new Model_PROD_base_Article();
            int id = 0;
            int.TryParse(hfArticleID.Value, out id);
            article.__PROD_base_Article_id = id;
            // Delete is tried only for a stored article. If it fails, no redirect or message
            // follows and the form stays as it was.
            if (id > 0 && article._Delete())
                Utility.Redirect(Page, "", "delete");
        }

        protected void gvArticles_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // DataItemIndex is -1 for header and footer rows, so only data rows become clickable.
            // A click posts back a Select command for that row.
            if (e.Row.DataItemIndex > -1)
                e.Row.Attributes["onclick"] = Page.ClientScript.GetPostBackClientHyperlink(gvArticles, "Select$" + e.Row.RowIndex.ToString());
        }

        protected void gvArticles_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // The row's hidden hfID field supplies the article id. The selection becomes a
            // redirect with that id rather than a grid selection.
            HiddenField id = (HiddenField)gvArticles.Rows[e.NewSelectedIndex].FindControl("hfID");
            Utility.Redirect(Page, id.Value, "");
        }

        public bool Clear()
        {
            // Save reads an empty hfArticleID as a new article, and the hidden ulInput makes both
            // Save and IsValidate skip the form.
            hfArticleID.Value = "";
            txtArticleNr.Text = "";
            txtArticleName.Text = "";
            txtPosition.Text = "";
            HelperWysiwyg.ArticleDescription = "";
            ulInput.Visible = false;
            btnDelete.Enabled = false;
            return true;
        }

        public bool Save()
        {
            // Without an open article there is nothing to store.
            if (!ulInput.Visible)
                return true;
            Model_PROD_base_Article article = new Model_PROD_base_Article();
            article.__fk_language_id = ((ProductDetails)Page)._LanguageID;
            int id = 0;
            int.TryParse(hfArticleID.Value, out id);
            // The stored article is read first so that fields the form does not set keep their
            // values. An id of 0 or less leaves a fresh model, and its id is forced to 0 below.
            if (id > 0)
                article._Read(id);
            article.__PROD_base_Article_id = id > 0 ? id : 0;
            article.__fk_PROD_base_Product_id = ((ProductDetails)Page)._ProductId;
            article.__article_nr = txtArticleNr.Text.Trim();
            article.__article_name = txtArticleName.Text.Trim();
            article.__active = cbActive.Checked;
            // A field the form does not send keeps the stored text.
            article.__description = Request.Form["wArticleDesc"] ?? article.__description;
            int position = 0;
            // A blank or non-numeric position is stored as 0.
            int.TryParse(txtPosition.Text, out position);
            article.__position = position;
            // Both the created and the modified contact are set to the current user, for existing
            // articles as well.
            article.__fk_Contact_Id_Created = Utility.GetLoginUserID(Request);
            article.__fk_Contact_Id_Modified = article.__fk_Contact_Id_Created;
            bool ok = article._Save();
            // The redirect gets the id the model holds after _Save, together with "ok" or "error".
            // Page_Load shows the saved notice only for a positive id.
            Utility.Redirect(Page, article.__PROD_base_Article_id.ToString(), ok ? "ok" : "error");
            return ok;
        }

        public bool Reload()
        {
            Model_PROD_base_Article article = new Model_PROD_base_Article();
            // The rows come from the product id and data language of the hosting ProductDetails
            // page.
            gvArticles.DataSource = article._GetArticlesByProductID(((ProductDetails)Page)._ProductId, ((ProductDetails)Page)._LanguageID);
            gvArticles.DataBind();
            return true;
        }

        public bool IsValidate()
        {
            // Repeats the rfvArticleNr check on the server. A hidden form passes; an open one
            // needs an article number that is not blank after trimming.
            return !ulInput.Visible || txtArticleNr.Text.Trim() != "";
        }

        private void ShowArticle(Model_PROD_base_Article article)
        {
            // A new article leaves hfArticleID empty, so Save stores it as new and the delete
            // button stays off.
            hfArticleID.Value = article.__PROD_base_Article_id > 0 ? article.__PROD_base_Article_id.ToString() : "";
            txtArticleNr.Text = article.__article_nr;
            txtArticleName.Text = article.__article_name;
            cbActive.Checked = article.__active;
            txtPosition.Text = article.__position.ToString();
            HelperWysiwyg.ArticleDescription = article.__description;
            // The editor is built under the field name wArticleDesc, the same name Save reads from
            // Request.Form. Its starting text is passed through HelperWysiwyg.ArticleDescription,
            // which is set on the line before.
            ltDescriptionEditor.Text = HelperWysiwyg.Wysiwyg10Editor(Renmenex.ContentUpdate.Identity.UILanguageId, "wArticleDesc", "");
            ulInput.Visible = true;
            btnDelete.Enabled = article.__PROD_base_Article_id > 0;
        }
    }
}
