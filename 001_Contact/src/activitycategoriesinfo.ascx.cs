/*
 * Lists the categories and checked topics of the contact named by the ContactID query value.
 * Page_Load picks the UI language and sets the header link. It then calls InitCategoryList, which
 * loads category and topic data sets for that contact and language and hands them to
 * fillCategoryList. That method pairs topic rows with category rows by fk_categories_id and writes
 * HTML list items into a literal. Unlike the address box, this runs on every request, postbacks
 * included.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;


public class Activity_infocontrols_CategoriesInfo : System.Web.UI.UserControl
{
    protected Renmenex.Labelling.Labelling CULabelling;
    protected Renmenex.Contact.Categories CategoriesTopics;
    protected DataSet CategoryDataSet;
    protected DataSet TopicDataSet;
    protected string MaskLanguage;
    protected string ContactID;

    protected HtmlAnchor TitleLink;
    protected Literal CategoriesLiteral;

    protected void Page_Load(object sender, EventArgs e)
    {
        // Schalte MaskLanguage auf Defaultwert des userControls, wenn keine
        // Session gesetzt ist.		
        MaskLanguage = "0";
        try
        {
            MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
        }
        catch { }
        // MaskLanguage is kept as a string for the Categories object and converted back to an int
        // for the labelling.
        CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

        // ContactID is null when the query value is absent; it is passed on as is to the link and
        // the category load.
        ContactID = this.Page.Request.QueryString["ContactID"];

        // Überschrift setzen
        Labelling();

        // Kategorien lesen und in Liste ausgeben
        InitCategoryList();
    }
    private void Labelling()
    {
        TitleLink.InnerText = CULabelling.getString("CategoriesLabel");
        TitleLink.Attributes.Add("href", "../contactcategories.aspx?contactid=" + ContactID);
    }
    private void InitCategoryList()
    {
        CategoriesTopics = new Renmenex.Contact.Categories();
        CategoriesTopics.ContactID = ContactID;
        CategoriesTopics.LanguageID = MaskLanguage;
        CategoriesTopics.Load();
        
        CategoryDataSet = CategoriesTopics.CategoryList;
        TopicDataSet = CategoriesTopics.TopicList;
        fillCategoryList();
    }
    private void fillCategoryList()
    {
        string outputText = "";

        // Every topic row is compared with every category row, so the work grows with categories
        // times topics; the output follows category order, then topic order within each category.
        for (int i = 0; i < CategoryDataSet.Tables[0].Rows.Count; i++)
        {
            bool firstTopicInCategory = true;
            // Both flags restart for each category, so the header appears only before its first
            // checked topic and the striping starts with ListItem in every category.
            bool characterBackgroundFlag = true;

            // Themen nach Kat auflisten:
            for (int j = 0; j < TopicDataSet.Tables[0].Rows.Count; j++)
            {
                // Topic gehört Category an(fk_categories_id in Topic)?
                if (Convert.ToInt32(TopicDataSet.Tables[0].Rows[j]["fk_categories_id"]) == Convert.ToInt32(CategoryDataSet.Tables[0].Rows[i]["fk_categories_id"]))
                {
                    // A topic counts as checked unless its value is null, empty or the text
                    // "False"; a DBNull converts to "" and so counts as unchecked.
                    if (TopicDataSet.Tables[0].Rows[j]["checked"] != null && Convert.ToString(TopicDataSet.Tables[0].Rows[j]["checked"]) != "False" && Convert.ToString(TopicDataSet.Tables[0].Rows[j]["checked"]) != "")// Topic angekreuzt für Contact?)
                    {
                        // A category without any checked topic gets no header and does not appear
                        // in the list at all.
                        if (firstTopicInCategory)
                        {   // Kategorie ausdrucken
                            outputText += "<li class=\"ListHeader\"><label>" + HttpUtility.HtmlEncode(Convert.ToString(CategoryDataSet.Tables[0].Rows[i]["Category"])) + "</label></li>";
                            firstTopicInCategory = false;
                        }
                        //Topic ausdrucken
                        if (characterBackgroundFlag)
                        {
                            outputText += "<li class=\"ListItem\"><label>" + HttpUtility.HtmlEncode(Convert.ToString(TopicDataSet.Tables[0].Rows[j]["Topic"])) + "</label></li>";
                            characterBackgroundFlag = false;
                        }
                        else
                        {
                            outputText += "<li class=\"ListAlternatingItem\"><label>" + HttpUtility.HtmlEncode(Convert.ToString(TopicDataSet.Tables[0].Rows[j]["Topic"])) + "</label></li>";
                            characterBackgroundFlag = true;
                        }
                    }
                }
            }
            // The literal is assigned after each category with the text built so far, so the last
            // pass holds the full list; with no category rows it is never assigned.
            CategoriesLiteral.Text = outputText;
        }
    }
}
