/*
 * Login control that signs users in by user name or e-mail, signs them out and issues a
 * forms-authentication cookie. Page_Load reads the raw request through __HandleRequest and chooses
 * login, logout or plain display from LoginToDo and the session's login flag. It then acts on the
 * result: a logged-in user gets a ticket and a redirect, and a failed or locked login gets a
 * message. Login and logout redirect to the same URL, so the next request sees their effect. Each
 * step appends to a trace that __GenerateJavaScript writes into the page as an HTML comment.
 */
using Renmenex.ContentUpdate.UI;
using Renmenex.SessionState;
using Renmenex.Utility;
using System;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Renmenex.ContentUpdate.UI
{
    public class CULogin : System.Web.UI.UserControl
    {
        #region controls
        protected Literal litLoginHeadline;
        protected HtmlTableRow trLoginUsername;
        protected Literal litUsername;
        protected HtmlGenericControl spanLoginUsername;
        protected HtmlTableRow trLoginPassword;
        protected Literal litPassword;
        protected HtmlGenericControl spanLoginPassword;
        protected HtmlTableRow trLoginLogout;
        protected Literal litLogout;
        protected HtmlTableRow trLoginMessage;
        protected Literal litMessage;
        protected HtmlTableRow trLockLoginMessage;
        protected Literal litLockLoginMessage;
        protected HtmlInputSubmit btLogin;
        protected PlaceHolder phJavaScript;
        #endregion

        #region local
        /// <summary>
        /// Holds the request values read by __HandleRequest. LoginKind "1" means login by user
        /// name; any other value means login by e-mail.
        /// </summary>
        private String _rLoginKind                      = "0";
        private String _rLoginToDo                      = "";
        private String _rLoginLog                       = "0";
        private String _rLoginUsername                  = "";
        private String _rLoginPassword                  = "";
        private String _rLoginUserHostAddress           = "";
        private String _rLoginUrl                       = "";
        private int    _rLoginCheckCategoryFormId       = 0;
        private int    _rLoginWebId                     = 0;
        /// <summary>
        /// Compared case-insensitively with "true". Only a non-empty session value
        /// "_renmenexCUPreview" replaces this default.
        /// </summary>
        private String _sLoginPreview                   = "false";
        
        /// <summary>
        /// Trace collected during the request and emitted as an HTML comment by
        /// __GenerateJavaScript.
        /// </summary>
        private StringBuilder _mInfo                    = new StringBuilder();
        #endregion
        protected void Page_Load(object sender, EventArgs e)
        {
            //Initialize the Sessio.
            CUSessionState session                  = (CUSessionState)Session["CUSessionState"];
            
            //If visible the message will be false.
            trLoginMessage.Visible                  = false;

            try
            {
                // Keeps only the first referrer of the session; errors while storing it are
                // ignored.
                if (Request.UrlReferrer != null && string.IsNullOrEmpty(session._LoginUrlReferrer))
                    session._LoginUrlReferrer               = Request.UrlReferrer.ToString();
            }
            catch
            {
                
            }

            this.__HandleRequest();
            
            // A login is tried only when the form asks for it with LoginToDo "1", nobody is logged
            // in, and both user name and password are non-empty.
            if (_rLoginToDo.Equals("1")   
                && !session._Login && !_rLoginUsername.Equals("") && !_rLoginPassword.Equals(""))
            {
                // __Login ends the response with a redirect to the same URL, so the session it
                // updated is evaluated again by the following request.
                this.__Login();
                this.__LoadLabelRegistered();
                this.trLoginUsername.Visible            = false;
                this.trLoginPassword.Visible            = false;
                this._rLoginToDo                        = "0";

                this._mInfo.AppendLine("if Login");
                this._mInfo.AppendLine("_rLoginToDo=" + this._rLoginToDo);
            }
            else if (session._Login && _rLoginToDo.Equals("0"))
            {
                this.__Logout();

                // Cache Object for Schreib- und Leserechte überschreiben wir die Sessi
                session                             = (CUSessionState)Session["CUSessionState"];

                this.__LoadLabelLogin();
                this.trLoginUsername.Visible          = true;
                this.trLoginPassword.Visible          = true;
                this._rLoginToDo                      = "1";
            }
            else
            {
                // Every other combination shows the login form. If the session is logged in, the
                // block below then swaps in the registered labels.
                this.__LoadLabelLogin();
                this.trLoginUsername.Visible          = true;
                this.trLoginPassword.Visible          = true;
                this._rLoginToDo                      = "1";

                this._mInfo.AppendLine("else _rLoginToDo.Equals(1)");
                this._mInfo.AppendLine("Login=" + session._Login);
            }

            // A logged-in session always ends with the registered labels. Outside preview mode it
            // also receives the forms-authentication cookie and is redirected.
            if (session._Login)
            {
                this.__LoadLabelRegistered();
                this.trLoginUsername.Visible            = false;
                this.trLoginPassword.Visible            = false;
                this._rLoginToDo                        = "0";

                
                if (!this._sLoginPreview.ToLower().Equals("true"))
                {

                    // The ticket lifetime comes from SessionTimeMinutes. A missing or non-numeric
                    // value leaves TryParse at 0, so 30 is restored; "45" makes the ticket expire
                    // 45 minutes after issue.
                    int timeoutminutes = 30;
                    if (!int.TryParse(CUSettings.__GetApplicationValue("SessionTimeMinutes"),
                                     out timeoutminutes))
                        timeoutminutes = 30;

                    //Create the ticket
                    FormsAuthenticationTicket ticket;
                    // userData joins the user id and e-mail with "|"; a user id of 7 gives "7|"
                    // followed by the address.
                    string userData = session._UserId + "|" + session._UserEmail; // custom data to be stored
                    ticket = new FormsAuthenticationTicket(
                                    version: 1,
                                    name: session._UserCode,
                                    issueDate: DateTime.Now,
                                    expiration: DateTime.Now.AddMinutes(timeoutminutes),
                                    isPersistent: false,
                                    userData: userData
                                    );
                    // The cookie added below has no expiry, which matches isPersistent false, so
                    // it lasts only for the browser session.
                    string enc_ticket = FormsAuthentication.Encrypt(ticket);
                    //Write the cookie
                    Response.Cookies.Add(new HttpCookie(FormsAuthentication.FormsCookieName, enc_ticket));
                    CULog.__SaveAsFileIfActivate("Renmenex.ContentUpdate.UI.Login",
                                 "if (clsSessionState._Login): clsSessionState._Login: " + session._Login);

                    // GetRedirectUrl returns the ReturnUrl of the request when present, otherwise
                    // the configured default URL. The redirect ends the response here.
                    Response.Redirect(FormsAuthentication.GetRedirectUrl(session._UserCode, false));
                }
            }
            else if (session._LoginError)
            {
                // A locked account hides the form and button and resets the session. The lock
                // message was already copied into litLockLoginMessage by __LoadLabelLogin earlier
                // in this load, so clearing the session does not lose it.
                if (session._LockLogin)
                {
                    trLockLoginMessage.Visible                = true;

                    this.trLoginUsername.Visible              = false;
                    this.trLoginPassword.Visible              = false;
                    this.btLogin.Visible                      = false;

                    Session.Clear();

                    CUSessionState clsSessionState            = new CUSessionState();
                    Session["CUSessionState"]                 = clsSessionState;
                }
                else
                {
                    // A plain failed login shows the message and keeps the form usable for another
                    // try.
                    trLoginMessage.Visible                    = true;                    
                    this.trLoginUsername.Visible              = true;
                    this.trLoginPassword.Visible              = true;
                    this.btLogin.Visible                      = true;
                }
            }

            _mInfo.AppendLine("Session: " + session._LoginErrorMessage);

            this.__GenerateJavaScript();
            
            CULog.__SaveAsFileIfActivate("Renmenex.COntentUpdate.UI.Login",
                                         "Page.Load.End: clsSessionState._Login: " + session._Login);
        }

        private void __GenerateJavaScript()
        {
            CUSessionState session                  = (CUSessionState)Session["CUSessionState"];

            StringBuilder sbI                       = new StringBuilder();
            Literal litScript                       = new Literal();
            Literal liteHTML                        = new Literal();

            #region JavaScript
            // Exposes the control's client id and login flag as script globals; _mLogin is "True"
            // or "False". The script always sets the element with id LoginToDo to '1', so the next
            // post from the page asks for a login; the markup must contain that element.
            sbI.AppendLine("<script language=\"javascript\" type=\"text/javascript\">");
            sbI.Append("   var _mClientId = '");
            sbI.Append(this.ClientID);
            sbI.AppendLine("';");
            sbI.Append("   var _mLogin = '");
            sbI.Append(session._Login.ToString());
            sbI.AppendLine("';");
            sbI.Append("   document.getElementById('LoginToDo').value = '1';");
            sbI.AppendLine("</script>");

            //Write JavaScript
            litScript.Text                          = sbI.ToString() + "\r\n";
            #endregion

            #region HTML

            // HtmlEncode turns < and > into entities, so a trace value containing "-->" or tags
            // stays inside the comment as text.
            liteHTML.Text                           = "<!--" + "\r\n" +
                                                      HttpUtility.HtmlEncode(_mInfo.ToString()) + "\r\n" +
                                                      "//-->" + "\r\n";
            #endregion
            
            phJavaScript.Controls.Add(litScript);

            phJavaScript.Controls.Add(liteHTML);
        }

        #region Request
        private void __HandleRequest()
        {
            // Request[...] searches query string, form, cookies and server variables in turn, so
            // each value may come from any of them.
            _rLoginKind                             = CUUtility.__ToString(Request["LoginKind"]);
            _rLoginToDo                             = CUUtility.__ToString(Request["LoginToDo"]);
            _rLoginLog                              = CUUtility.__ToString(Request["LoginLog"]);
            _rLoginUsername                         = CUUtility.__ToString(Request["LoginUsername"]);
            _rLoginPassword                         = CUUtility.__ToString(Request["LoginPassword"]);
            _rLoginCheckCategoryFormId              = CUUtility.__ToInt(Request["LoginCheckCategoryFormId"]);
            _rLoginWebId                            = CUUtility.__ToInt(Request["LoginWebId"]);

            if (HttpContext.Current.Request.UserHostAddress != null)
                _rLoginUserHostAddress              = HttpContext.Current.Request.UserHostAddress.ToString();
            if (HttpContext.Current.Request.Url != null)
                _rLoginUrl                          = HttpContext.Current.Request.Url.ToString();

            // The preview flag is taken from the session only when it is present and non-empty.
            if (Session["_renmenexCUPreview"] != null && !Session["_renmenexCUPreview"].ToString().Equals(""))
                _sLoginPreview                      = Session["_renmenexCUPreview"].ToString();

            _mInfo.AppendLine("_rLoginKind = " + _rLoginKind);
            _mInfo.AppendLine("_rLoginToDo = " + _rLoginToDo);
            _mInfo.AppendLine("_rLoginCheckCategoryFormId = " + _rLoginCheckCategoryFormId);
            _mInfo.AppendLine("_rLoginWebId = " + _rLoginWebId);
            // The user name is written to the trace as its own line.
            _mInfo.AppendLine(_rLoginUsername);
        }
        #endregion

        #region Login
        private void __Login()
        {
            //Initialize the Session.
            CUSessionState session                  = (CUSessionState)Session["CUSessionState"];
            
            Container                   cLabelLogin = new Container();
            int iCategoryId                         = 0;

            // The web id is applied only when positive; otherwise the container keeps its own
            // setting.
            if (_rLoginWebId > 0)
            {
                cLabelLogin.WebId = _rLoginWebId;
            }

            cLabelLogin.LoadByName(@"LoginContainerPublic");
            // The category comes from the Dimension field when it is numeric, so "12" gives 12;
            // otherwise it stays 0.
            if (CUUtility.__IsNumeric(cLabelLogin.Fields["Dimension"].Value))
                iCategoryId = Convert.ToInt32(cLabelLogin.Fields["Dimension"].Value);

            session._LoginUserSetCategoryId          = iCategoryId;
            session._LoginUserPassword               = _rLoginPassword;
            session._LoginUserHostAddress            = _rLoginUserHostAddress;
            session._LoginUrl                        = _rLoginUrl;
            session._LoginCheckCategoryFormId        = _rLoginCheckCategoryFormId;
                        
            // LoginLog "1" turns error logging on; other values leave the flag unchanged.
            if (_rLoginLog.Equals("1")) session._LoginErrorLog      = true;

            // Only "1" selects the user-name login; an empty or any other LoginKind fills
            // _LoginUserEmail and logs in by e-mail.
            if (_rLoginKind.Equals("1")) 
            {
                session._LoginUserName              = _rLoginUsername;
                session.__LoginByUsername();
            }
            else 
            {
                session._LoginUserEmail              = _rLoginUsername;
                session.__LoginByEmail();
            }

            if (!session._Login)
            {
                trLoginMessage.Visible              = true;

                // Exactly one of the two messages is visible, depending on whether the account is
                // locked.
                this.litMessage.Visible             = !session._LockLogin;
                this.litLockLoginMessage.Visible    = session._LockLogin;
            }
            else 
            {
                _rLoginToDo = "0";
            }

            _rLoginUsername = "";
            _rLoginPassword = "";

            CULog.__SaveAsFileIfActivate("Renmenex.COntentUpdate.UI.Login", "__Login(): clsSessionState._Login: " + session._Login);

            // The redirect ends the response, so the next load of this control works from the
            // updated session.
            Response.Redirect(Request.Url.ToString(), true);

        }

        protected void btLogin_Click(object sender, System.EventArgs e)
        {
        }
        #endregion

        #region Logout
        private void __Logout()
        {

            this.__LoadLabelLogin();

            this._rLoginToDo                        = "1";

            this.trLoginUsername.Visible            = true;
            this.trLoginPassword.Visible            = true;
            
            this._rLoginUsername                    = "";
            this._rLoginPassword                    = "";

            // Clear removes every session entry, including the preview flag, before a fresh
            // CUSessionState takes the shared key.
            Session.Clear();

            CUSessionState clsSessionState          = new CUSessionState();
            Session["CUSessionState"]               = clsSessionState;

            this._mInfo.AppendLine("function Logout");

            // Redirect without a second argument also ends the response, so the appended trace
            // line is never rendered.
            Response.Redirect(Request.Url.ToString());
        }
        #endregion

        #region LoadLabel
        private void __LoadLabelLogin()
        {
            CUSessionState clsSessionState = (CUSessionState)Session["CUSessionState"];
            Container                   cLabelLogin = new Container();

            if (_rLoginWebId > 0)
            {
                cLabelLogin.WebId = _rLoginWebId;
            }

            // Login labels are loaded in the session user's language.
            cLabelLogin.LanguageCode = clsSessionState._UserLanguageId;
            cLabelLogin.LoadByName(@"LoginContainerPublic");
            
            litLoginHeadline.Text                   = cLabelLogin.Fields["headlineRightColumn"].Value;
            litUsername.Text                        = cLabelLogin.Fields["username"].Value;
            litPassword.Text                        = cLabelLogin.Fields["password"].Value;
            litMessage.Text                         = cLabelLogin.Fields["LoginFailed"].Value;
            litLockLoginMessage.Text                = clsSessionState._LockLoginMessage;
            // HtmlInputSubmit encodes its value when rendering, so the stored text is decoded
            // first to keep entities from appearing encoded twice.
            btLogin.Value                           = Server.HtmlDecode(cLabelLogin.Fields["button"].Value);

            spanLoginUsername.Attributes.Add("title", cLabelLogin.Fields["UsernameRequired"].Value);
            spanLoginPassword.Attributes.Add("title", cLabelLogin.Fields["PasswordRequired"].Value);
        }
        private void __LoadLabelRegistered()
        {
            CUSessionState clsSessionState          = (CUSessionState)Session["CUSessionState"];
            Container cLabelLogin                   = new Container();

            if (_rLoginWebId > 0)
            {
                cLabelLogin.WebId                   = _rLoginWebId;
            }

            // Registered labels follow the same language and web id rules as the login labels.
            cLabelLogin.LanguageCode                 = clsSessionState._UserLanguageId;
            cLabelLogin.LoadByName(@"LoginContainerRegistered");

            litLoginHeadline.Text                   = cLabelLogin.Fields["headlineRightColumn"].Value;
            btLogin.Value                           = Server.HtmlDecode(cLabelLogin.Fields["button"].Value);
        }
        #endregion

        #region Initialize
        /// <summary>
        /// Runs before Page_Load, so each cast of Session["CUSessionState"] in this control finds
        /// an object.
        /// </summary>
        protected void Page_Init(object sender, System.EventArgs e)
        {
            // Create the session state if it does not exist yet
            if (Session["CUSessionState"] == null)
            {
                CUSessionState clsSessionState      = new CUSessionState();
                Session["CUSessionState"]           = clsSessionState;
            }
        }
        #endregion
    }
}
