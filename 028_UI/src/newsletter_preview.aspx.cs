/*
 * Lets the user choose between a preview report and an overview report for the newsletter object
 * given by obj_id, then redirects to showreport.aspx. Choosing preview first rebuilds the preview
 * data: CalculationDelivery loads the object, deletes its existing preview delivery, creates a
 * delivery for each language loaded for the object and then sets the delivery status.
 */
#region Using statements...

using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Contact;
using Renmenex.Reports.UI;
using Renmenex.ContentUpdate;
using Microsoft.ReportingServices;
using Renmenex.Labelling;
#endregion

public partial class Newsletter_Preview : System.Web.UI.Page
{
    protected Renmenex.Labelling.Labelling CULabelling;
    protected int MaskLanguage;
    protected string ObjID;
    public String genPreview;

    protected void Page_Load(object sender, EventArgs e)
    {
        MaskLanguage = 0;
        try
        {
            MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
        }
        catch
        { }

        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

        try
        {
            ObjID = Request.QueryString["obj_id"];
        }
        catch
        {
        }

        // Labelling also inserts the radio items, so it runs only on the first request; running it
        // again would add the items a second time to the list restored from ViewState.
        if (!this.Page.IsPostBack)
        {
            Labelling();
        }
    }

    #region "Labelling"

    private void Labelling()
    {
        this.Page.Title = CULabelling.getString("RenmenexReportLabel");
        ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
        TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");
        Tab1.InnerText = CULabelling.getString("NewsletterLabel");
        TitlePartLabel.InnerText = CULabelling.getString("NewsletterLabel");
        StatisticLabel.InnerText = CULabelling.getString("StatisticsLabel");
        GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

        SelectRadioButtonList.Items.Insert(0, CULabelling.getString("PreviewLabel"));
        SelectRadioButtonList.Items[0].Value = "0";
        SelectRadioButtonList.Items[0].Selected = true;

        SelectRadioButtonList.Items.Insert(1, CULabelling.getString("OverviewLabel"));
        SelectRadioButtonList.Items[1].Value = "1";
    }

    #endregion

    #region GenerateButton_Click

    /// <summary>
    /// Value "0" rebuilds the preview deliveries before redirecting, and any other value goes
    /// straight to the overview report. ObjID is passed on as it is.
    /// </summary>
    protected void GenerateButton_Click(object sender, EventArgs e)
    {
        string Url = "";
        switch (SelectRadioButtonList.SelectedValue)
        {
            case "0":

                CalculationDelivery();
                Url = "nl_delivery_preview";
                break;
            default:
                Url = "nl_delivery_overview";
                break;
        }

        string par = "?report=" + Url;
        par = par + "&obj_id=" + ObjID;

        Response.Redirect("showreport.aspx" + par);
    }
    #endregion

    /// <summary>
    /// Vorschaudaten neu erstellen
    /// </summary>
    private void CalculationDelivery()
    {
        Renmenex.ContentUpdate.Delivery D;
        Renmenex.ContentUpdate.Languages L;
        Renmenex.ContentUpdate.Obj O;

        // Convert.ToInt32 gives 0 for a null obj_id and throws for text that isn't numeric.
        O = new Renmenex.ContentUpdate.Obj();
        O.Load(Convert.ToInt32(ObjID));

        D = new Renmenex.ContentUpdate.Delivery(O);
        D.Type = Renmenex.ContentUpdate.DeliveryType.All;
        // The old preview data is removed before the new deliveries are created.
        D.DeletePreviewDelivery();

        L = new Renmenex.ContentUpdate.Languages();
        L.Load(Convert.ToInt32(ObjID));
        try
        {
            // The languages are indexed from 1 to Count. An exception stops the loop without a
            // message, and the status is still set afterwards.
            for (int i = 1; i <= L.Count; i++)
            {
                D.CreateDelivery(L[i].Id);
            }
        }
        catch
        { }

        // The status is set only after the deliveries have been created.
        D.Status = (int)Renmenex.ContentUpdate.DeliveryStatus.Process;
    }
}
