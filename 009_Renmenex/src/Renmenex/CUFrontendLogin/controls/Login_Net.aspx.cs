/*
 * User control that logs a front-end user in or out through the shared CUSessionState in
 * Session["CUSessionState"]. The hidden field _fLoginToDo carries the mode between posts: "1"
 * shows the login form, and "0" marks a logged-in user. Login and logout texts are read from the
 * content containers LoginContainerPublic and LoginContainerRegistered.
 */
using Renmenex.ContentUpdate;
using Renmenex.SessionState;
using System;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Renmenex.CUFrontendLogin.controls
{
    public class Login_Net : System.Web.UI.UserControl
    {
        protected HtmlForm form1;
        protected HiddenField _fLoginToDo;
        protected Literal litLoginHeadline;
        protected Literal litUsername;
        protected Literal litPassword;
        protected Literal litLogout;
        protected HtmlTableRow trLoginUsername;
        protected TextBox itbLoginUserName;
        protected RequiredFieldValidator rfvLoginUsername;
        protected HtmlTableRow trLoginPassword;
        protected TextBox itbLoginPassword;
        protected RequiredFieldValidator rfvLoginPassword;
        protected HtmlTableRow trLoginLogout;
        protected HtmlTableRow trLoginMessage;
        protected Literal litMessage;
        protected Button btLogin;

        protected void Page_Load(object sender, EventArgs e)
        {
            CUSessionState sessionMain = (CUSessionState)Session["CUSessionState"];

            //If visible the message will be false.
            trLoginMessage.Visible = false;

            // This branch runs when the hidden field is not "1" and both session entries exist.
            // Those entries only gate the branch; __Login takes the credentials from the text
            // boxes.
            if (!_fLoginToDo.Value.Equals("1")
                && Session["_txtLoginUserName"] != null && Session["_txtLoginUserPassword"] != null)
            {
                this.__Login();

                this.__LoadLabelRegistered();

                // On a first GET, the password box is emptied, the mode set to "0" and both input
                // rows hidden after the login attempt.
                if (!this.IsPostBack)
                {
                    this.itbLoginPassword.Text = "";
                    _fLoginToDo.Value = "0";

                    trLoginUsername.Visible = false;
                    trLoginPassword.Visible = false;
                }

                return;
            }
            
            // Reached whenever the login branch is skipped: a session that is already logged in is
            // ended here, otherwise the login form is prepared and the mode set to "1".
            if (sessionMain._Login)
            {
                this.__Logout();
            }
            else
            {
                this._fLoginToDo.Value = "1";
                __LoadLabelLogin();
            }
        }

        private void __Login()
        {
            CUSessionState mSession = (CUSessionState)Session["CUSessionState"];
            mSession._LoginUserName = this.itbLoginUserName.Text;
            mSession._LoginUserPassword = this.itbLoginPassword.Text;
            // __LoginByUsername sets _Login on the session; both boxes are cleared afterwards
            // whatever the outcome.
            mSession.__LoginByUsername();

            if (!mSession._Login)
            {
                trLoginMessage.Visible = true;
            }
            else
            {
                this._fLoginToDo.Value = "0";

            }

            this.itbLoginUserName.Text = "";
            this.itbLoginPassword.Text = "";
        }

        private void __Logout()
        {
            __LoadLabelLogin();
            this._fLoginToDo.Value = "1";

            this.trLoginUsername.Visible = true;
            this.trLoginPassword.Visible = true;

            this.rfvLoginUsername.Enabled = false;
            this.rfvLoginPassword.Enabled = false;

            this.itbLoginUserName.Text = "";
            this.itbLoginPassword.Text = "";

            // Clearing the whole session also removes the two entries that gate the login branch.
            // The fresh CUSessionState keeps later casts of Session["CUSessionState"] from
            // returning null.
            Session.Clear();

            CUSessionState mSession = new CUSessionState();
            Session["CUSessionState"] = mSession;
        }

        protected void btLogin_Click(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Runs before Page_Load, so the cast there finds a CUSessionState.
        /// </summary>
        protected void Page_Init(object sender, System.EventArgs e)
        {
            // Create the session state if it does not exist yet (as CULogin and LoginForm do)
            if (Session["CUSessionState"] == null)
            {
                Session["CUSessionState"] = new CUSessionState();
            }
        }
        private void __LoadLabelLogin()
        {
            // No language or web id is set on this container, unlike the labels of the CULogin
            // control, so the texts come from the container as loaded by name alone.
            Container cLabelLogin = new Container();
            cLabelLogin.LoadByName(@"LoginContainerPublic");

            litLoginHeadline.Text = cLabelLogin.Fields["headlineRightColumn"].Value;
            litUsername.Text = cLabelLogin.Fields["username"].Value;
            litPassword.Text = cLabelLogin.Fields["password"].Value;
            litMessage.Text = cLabelLogin.Fields["LoginFailed"].Value;
            btLogin.Text = cLabelLogin.Fields["button"].Value;

            rfvLoginUsername.ErrorMessage = cLabelLogin.Fields["UsernameRequired"].Value;
            rfvLoginPassword.ErrorMessage = cLabelLogin.Fields["password"].Value;

            rfvLoginUsername.ToolTip = cLabelLogin.Fields["UsernameRequired"].Value;
            rfvLoginPassword.ToolTip = cLabelLogin.Fields["PasswordRequired"].Value;

            btLogin.Attributes.Add("name", "btLogin");
            itbLoginUserName.Attributes.Add("name", "LoginUserName");
            itbLoginPassword.Attributes.Add("name", "LoginPassword");
        }
        private void __LoadLabelRegistered()
        {
            Container cLabelLogin = new Container();
            cLabelLogin.LoadByName(@"LoginContainerRegistered");

            litLoginHeadline.Text = cLabelLogin.Fields["headlineRightColumn"].Value;
        }
    }
}
