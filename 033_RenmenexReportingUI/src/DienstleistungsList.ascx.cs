namespace Renmenex.Reporting.UI
{
  using System;
  using System.Data;
  using System.Web;
  using System.Web.Security;
  using System.Web.UI;
  using System.Web.UI.WebControls;
  using System.Web.UI.WebControls.WebParts;
  using System.Web.UI.HtmlControls;
  using Renmenex.Labelling;
  using Renmenex;

  public class DienstleistungsList : System.Web.UI.UserControl
  {

    #region Variables

    /// <summary>
    /// Define language for the labelling
    /// </summary>
    protected Labelling CULabelling;

    /// <summary>
    /// The mask language
    /// </summary>
    protected int MaskLanguage;

    protected HtmlGenericControl TitleLabel;
    protected GridView DLGrid;

    #endregion

    #region Delegates

    private Delegates.ActionEventHandler editServiceDel;
    public event Delegates.ActionEventHandler EditService
    {
      add
      {
        Delegates.ActionEventHandler handler = this.editServiceDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Combine(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.editServiceDel, next, prev);
        } while (handler != prev);
      }
      remove
      {
        Delegates.ActionEventHandler handler = this.editServiceDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Remove(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.editServiceDel, next, prev);
        } while (handler != prev);
      }
    }
    #endregion

    #region Methods

    /// <summary>
    /// Handles the Load event of the Page control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    protected void Page_Load(object sender, EventArgs e)
    {
      try
      {
        this.MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
      }
      catch
      {
      }

      // Language 0 is used if reading the identity failed.
      this.CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);

      // Labels and the grid are set only on the first request. After that, the grid rebuilds from
      // ViewState until BindGrid is called again.
      if (!IsPostBack)
      {
        // labelling of standard controls
        Labelling();

        // bind the grid
        BindGrid();
      }
    }

    /// <summary>
    /// Labelling of standard controls
    /// </summary>
    private void Labelling()
    {
      this.TitleLabel.InnerText = CULabelling.getString("AlleDienstleistungenLabel");
      // Columns are addressed by position: 0 holds the name and 1 holds the active state.
      // Reordering the markup columns would put these headers on the wrong columns.
      this.DLGrid.Columns[0].HeaderText = CULabelling.getString("NotationLabel");
      this.DLGrid.Columns[1].HeaderText = CULabelling.getString("AktivLabel");
    }

    /// <summary>
    /// get all services to bind the grid
    /// </summary>
    public void BindGrid()
    {
      DLGrid.DataSource = ServiceType.GetAllServices();
      // service_type_id becomes the row key that the edit event passes on.
      DLGrid.DataKeyNames = new string[] { "service_type_id" };
      DLGrid.DataBind();
    }

    /// <summary>
    /// Handles the RowDataBound event of the DLGrid control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.Web.UI.WebControls.GridViewRowEventArgs"/> instance containing the event data.</param>
    protected void DLGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
      if (e.Row.RowType == DataControlRowType.DataRow)
      {
        // get literal from active template column for getting it's value
        Literal active = (Literal)e.Row.FindControl("StatusLiteral");

        DataRowView data = (DataRowView)e.Row.DataItem;
        // Replaces the raw active flag with a Yes or No label in the current language.
        if (Renmenex.Reporting.DB.ToBoolean(data["active"]))
          active.Text = CULabelling.getString("YesLabel");
        else
          active.Text = CULabelling.getString("NoLabel");
      }
    }

    /// <summary>
    /// Handles the RowEditing event of the DLGrid control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.Web.UI.WebControls.GridViewEditEventArgs"/> instance containing the event data.</param>
    protected void DLGrid_RowEditing(object sender, GridViewEditEventArgs e)
    {
      // raise edit event with the key of the selected row
      this.editServiceDel(null, DLGrid.DataKeys[e.NewEditIndex][0]);
    }
    #endregion
  }
}
