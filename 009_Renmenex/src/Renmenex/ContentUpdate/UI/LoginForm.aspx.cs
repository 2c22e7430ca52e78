/*
 * A login user control that runs a login and password workflow picked by the LoginToDo request
 * value. The steps are: log in, show the reset form, save a reset password, request a reset mail,
 * and show or save a password change for a signed-in user. Page_Init makes sure a CUSessionState
 * exists before Page_Load reads it. Page_Load fills the _r fields through __HandleRequest, then
 * either forces a login or switches on the step to toggle table rows, set the button caption and
 * form action, and call the matching handler. Passwords are encrypted with a shared key from
 * settings before they reach DataService, and results are shown through litMessage and
 * trLoginMessage.
 */
using System;

#region cadmino using
using Renmenex.Utility;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text;
using System.Net;
using System.IO;
#endregion

namespace Renmenex.ContentUpdate.UI
{
  public class LoginSecureWS : System.Web.UI.UserControl
  {
    #region object declaration

    //request parameter
    private string _rLoginToDo = "";
    /// <summary>
    /// Overwritten by __HandleRequest from the "DimesionId" key (spelled so); __Login parses it,
    /// and a non-numeric value becomes 0.
    /// </summary>
    private string _rDimensionId = "0";
    private string _rLoginUsername = "";
    private string _rLoginPassword = "";

    //objects
    public string formAction = "";
    public string currentEmail = "";

    /// <summary>
    /// Base address of the account web service; SendPasswordRequest appends the method name to it.
    /// </summary>
    private const string webServiceRoot = "http://accounts.example/PortalAdmin/tool/UserAccount.asmx/";

    #endregion

    private System.Text.StringBuilder _mInfo = new System.Text.StringBuilder();
    protected System.Web.UI.WebControls.Literal litLoginHeadline;
    protected System.Web.UI.HtmlControls.HtmlTableRow trLoginUsername;
    protected System.Web.UI.WebControls.Literal litUsername;
    protected System.Web.UI.HtmlControls.HtmlGenericControl spanLoginUsername;
    protected System.Web.UI.HtmlControls.HtmlTableRow trLoginPassword;
    protected System.Web.UI.WebControls.Literal litPassword;
    protected System.Web.UI.HtmlControls.HtmlGenericControl spanLoginPassword;
    protected System.Web.UI.HtmlControls.HtmlTableRow trEmail;
    protected Literal Literal3;
    protected HtmlTableRow trOldPassword;
    protected Literal litOldPassword;
    protected HtmlTableRow trNewPassword;
    protected Literal litNewPassword;
    protected HtmlTableRow trNewPasswordConfirm;
    protected Literal litConfirmPassword;
    protected HtmlTableRow trLoginLogout;
    protected Literal litLogout;
    protected HtmlTableRow trLoginMessage;
    protected Literal litMessage;
    protected HtmlInputSubmit btLogin;
    protected HtmlAnchor btnGoToLogin;
    protected Literal litButtonContainer;



    /// <summary>
    /// Steps by LoginToDo: "1" with credentials logs in, "2"/"3" show and save a reset password,
    /// "4" requests a reset mail, "5"/"6" show and save a password change, anything else shows the
    /// login form.
    /// </summary>
    protected void Page_Load(object sender, System.EventArgs e)
    {
      //get session
      Renmenex.SessionState.CUSessionState vSession = Session["CUSessionState"] as Renmenex.SessionState.CUSessionState;

      //old gui ... no messages
      trLoginMessage.Visible = false;

      //save url referrer
      try
      {
        // Only the first referrer of the session is kept, because it is stored only while none is
        // saved; any exception while reading it is ignored.
        if (Request.UrlReferrer != null && string.IsNullOrEmpty(vSession._LoginUrlReferrer))
          vSession._LoginUrlReferrer = Request.UrlReferrer.ToString();
      }
      catch
      {
      }

      //get request parameter
      __HandleRequest();

      // All four conditions are needed: a "1" with an empty username or password, or an already
      // logged-in session, falls through to the switch, where "1" hits the default case and shows
      // the login form again.
      if (_rLoginToDo.Equals("1") && !vSession._Login && !_rLoginUsername.Equals("") && !_rLoginPassword.Equals(""))
      {
        //force login
        __LoadLabelLogin();
        __Login();
        // Replaces any value __Login set, such as "2" after an expiry notice.
        _rLoginToDo = "0";
      }
      else
      {
        switch (_rLoginToDo)
        {
          //save new userpassword
          case "2":
            trNewPassword.Visible = trNewPasswordConfirm.Visible = trEmail.Visible = true;
            trLoginUsername.Visible = trLoginPassword.Visible = false;
            btLogin.Value = "Passwort speichern";
            //submit to save process
            formAction = " action='" + System.Web.HttpUtility.HtmlAttributeEncode(Request.Url.ToString().ToLower().Replace("logintodo=2", "LoginToDo=3")) + "' ";
            // The e-mail shown comes from the "username" query value, which the reset link built
            // in __Login carries.
            currentEmail = CUUtility.__ToString(Request["username"]);
            break;
          //save new userpassword
          case "3":
            trNewPassword.Visible = trNewPasswordConfirm.Visible = trEmail.Visible = true;
            trLoginUsername.Visible = trLoginPassword.Visible = false;
            currentEmail = CUUtility.__ToString(Request["username"]);
            btLogin.Value = "Passwort speichern";
            //submit to save process
            formAction = " action='" + System.Web.HttpUtility.HtmlAttributeEncode(Request.Url.ToString().ToLower().Replace("logintodo=2", "LoginToDo=3")) + "' ";
            //save password
            __handleSavePassword();
            break;
          //forgot password?
          case "4":
            // Labels are loaded first so __handleRequestPassword can then override the button
            // caption and message.
            __LoadLabelLogin();
            __handleRequestPassword();
            break;

          //change userpassword
          case "5":
            //check session active
            CheckSession();
            trOldPassword.Visible = trNewPassword.Visible = trNewPasswordConfirm.Visible = true;
            trEmail.Visible = trLoginUsername.Visible = trLoginPassword.Visible = false;
            //submit to save process
            formAction = " action='" + System.Web.HttpUtility.HtmlAttributeEncode(Request.Url.ToString().ToLower().Replace("logintodo=5", "LoginToDo=6")) + "' ";
            btLogin.Value = "Speichern";
            break;
          //save new userpassword
          case "6":
            trOldPassword.Visible = trNewPassword.Visible = trNewPasswordConfirm.Visible = true;
            trEmail.Visible = trLoginUsername.Visible = trLoginPassword.Visible = false;
            btLogin.Value = "Speichern";
            //save password
            __handleSavePasswordDirect();
            break;

          default:
            __LoadLabelLogin();
            trLoginUsername.Visible = true;
            trLoginPassword.Visible = true;
            // Marks the control as being in the plain login step.
            _rLoginToDo= "1";
            break;
        }
      }
    }

    /// <summary>
    /// The Request indexer looks in the query string, form, cookies and server variables in that
    /// order, so each value can come from a GET link or a posted form.
    /// </summary>
    private void __HandleRequest()
    {
      _rLoginToDo = CUUtility.__ToString(Request["LoginToDo"]);
      _rDimensionId = CUUtility.__ToString(Request["DimesionId"]);
      _rLoginUsername = CUUtility.__ToString(Request["LoginUsername"]);
      _rLoginPassword = CUUtility.__ToString(Request["LoginPassword"]);
    }

    //standard login from url get request
    private void __Login()
    {
      //get session
      Renmenex.SessionState.CUSessionState vSession = Session["CUSessionState"] as Renmenex.SessionState.CUSessionState;

      int vDimensionId = 0;
      // A failed parse leaves vDimensionId at 0.
      int.TryParse(_rDimensionId, out vDimensionId);

      // Form definition 1 and language 0 are fixed for this login; the reset link and password
      // request use the same form id.
      int vFormDefId = 1;
      int vLanguageId = 0;

      string vUserName = _rLoginUsername;
      int vErrorCode = 0;
      string vErrorMessage = "";
      string vMessageToUser = "";


      //1. check login active
      Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Model.PasswordRule vPasswordRule = Renmenex.ContentUpdate.WebServices.SecurePagesLogin.DataAccess.DataService.GetPasswordRule(vFormDefId, _rLoginUsername, vLanguageId);



      //redirct url
      string vRedirectUrl = Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper.SettingHelper.GetSetting("CONT", "SecurePagesLogin_DefaultURL");

      // When the rule forbids login, the user is locked and LockMessage is shown; the password is
      // never checked in that case.
      if (!vPasswordRule.IsAllowLogin())
      {
        //login is locked
        Renmenex.ContentUpdate.WebServices.SecurePagesLogin.DataAccess.DataService.LockUser(vUserName, vFormDefId);
        litMessage.Text = vPasswordRule.LockMessage;
        trLoginMessage.Visible = true;
      }
      else
      {
        string vPasswordDecrypt = _rLoginPassword;
        // Login receives both the encrypted and the entered password.
        string vPassword = Renmenex.Utility.CUSecurity.__Encrypt(vPasswordDecrypt, Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper.SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));

        //check login
        bool vLoginOk = Renmenex.ContentUpdate.WebServices.SecurePagesLogin.DataAccess.DataService.Login(vUserName, vPassword, vPasswordDecrypt, System.Web.HttpContext.Current.Request.UserHostAddress, vFormDefId, out vErrorCode, out vErrorMessage);

        //set login bypass password
        if (vLoginOk)
        {
          // Prepares the session for __LoginByEmail: e-mail, category id from the request and the
          // bypass flag, with stored password and host address cleared.
          vSession._LoginUserSetCategoryId = vDimensionId;
          vSession._LoginUserPassword = "";
          vSession._BypassPassword = true;
          vSession._LoginUserHostAddress = "";
          vSession._LoginUserEmail = vUserName;

          if (vSession.__LoginByEmail())
          {
            //login is successful (cu user is logged in at NOT login in)

            //join defaultAreasOfInterestIds
            vSession.__JoinArea(vDimensionId, vSession._UserCategoryTopicIds);

            // An expired or soon-expiring password shows a message and a reset link instead of
            // redirecting.
            if (vPasswordRule.IsPasswordExpired() || vPasswordRule.IsAboutToExpired())
            {
              // E.g. ExpireDays 5 gives "Ihr Password läuft ab in 5 Tag(en). …"; an expired
              // password uses ExpireMessage instead.
              vMessageToUser = vPasswordRule.IsPasswordExpired() ? vPasswordRule.ExpireMessage : "Ihr Password läuft ab in [days] Tag(en). Bitte erneuern Sie Ihr Passwort.".Replace("[days]", vPasswordRule.ExpireDays.ToString());

              // A generated code is stored as a reset request valid for vHours from now; the
              // setting defaults to "48", and an unparsable value gives 0 hours, so the request
              // expires immediately.
              string vHash = Renmenex.ContentUpdate.WebServices.SecurePagesLogin.DataAccess.DataService.GenCode();
              int vHours = 0;
              int.TryParse(Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper.SettingHelper.GetSetting("CONT", "SecurePagesLogin_ActivationExpire", "48"), out vHours);

              Renmenex.ContentUpdate.WebServices.SecurePagesLogin.DataAccess.DataService.RequestPassword(vUserName,
                              vHash, vFormDefId, System.DateTime.Now.AddHours(vHours), out vErrorMessage);

              string vUrlResetPassword = "reset_pwd_extranet_noscript.aspx";
              vUrlResetPassword = string.Format("{0}?action=resetpwd&username={1}&hash={2}&formDefId={3}&LoginToDo=2",
                vUrlResetPassword, System.Web.HttpUtility.UrlEncode(vUserName), vHash, vFormDefId);

              litButtonContainer.Text = string.Format("<a class='btn-default' href='{0}'>Jetzt Ändern</a>", vUrlResetPassword);
              _rLoginToDo = "2";

              litMessage.Text = "Login erfolgreich. <br/>" + vMessageToUser;
              litButtonContainer.Visible = trLoginMessage.Visible = true;
              btLogin.Visible = trLoginPassword.Visible = trLoginUsername.Visible = false;
            }
            else
            {
              //redirect to default shared url
              Response.Redirect(!string.IsNullOrEmpty(Request.Url.ToString()) ? Request.Url.ToString() : vRedirectUrl, true);
            }
          }
        }
        else
        {
          // Reached when Login returns false; vErrorCode and vErrorMessage are not shown.
          litMessage.Text = "Login nicht erfolgreich.";
          trLoginMessage.Visible = true;    
          _rLoginToDo = "0";
        }
      }
    }

    /// <summary>
    /// Step 3: the hash, username and formDefId all come from the reset link's query string, and
    /// the hash is passed to SavePassword.
    /// </summary>
    private void __handleSavePassword()
    {
      string vHash = CUUtility.__ToString(Request["hash"]);
      string vUserName = CUUtility.__ToString(Request["username"]);
      int vFormDefId = CUUtility.__ToInt(Request["formDefId"]);
      string vMessageToUser = "";

      string vNewPassword = CUUtility.__ToString(Request["NewPassword"]);
      string vNewPasswordConfirm = CUUtility.__ToString(Request["NewPasswordConfirm"]);


      // An empty new password also fails this test and gets the mismatch message.
      if (!string.IsNullOrEmpty(vNewPassword) && vNewPassword == vNewPasswordConfirm)
      {
        //validate password before save it
        bool vValidPassword = Renmenex.ContentUpdate.WebServices.SecurePagesLogin.UserAccount.ValidatePassword(vFormDefId, vNewPassword, vUserName, 0, out vMessageToUser);


        // Encryption runs before the validity check; because && short-circuits, SavePassword is
        // only called for a valid password.
        string vNewPasswordreEncrypted = Renmenex.Utility.CUSecurity.__Encrypt(vNewPassword, Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper.SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));
        if (vValidPassword && Renmenex.ContentUpdate.WebServices.SecurePagesLogin.DataAccess.DataService.SavePassword(vUserName, vNewPasswordreEncrypted, vHash))
        {
          litMessage.Text = "Das Passwort wurde ge&auml;ndert. Bitte geben Sie ab jetzt das neue Passwort ein.";
          //change button for login button
          btLogin.Visible = false;
          // The go-to-login anchor is always the inverse of the submit button, so exactly one of
          // them is visible.
          btnGoToLogin.Visible = !btLogin.Visible;
        }
        else
        {
          litMessage.Text = vMessageToUser;
          btLogin.Visible = true;
          btnGoToLogin.Visible = !btLogin.Visible;
        }

      }
      else
      {
        litMessage.Text = "Die beiden Passwörter stimmen nicht überein";
      }

      //show infor message
      trLoginMessage.Visible = true;
    }

    /// <summary>
    /// Step 6: unlike step 3, the user id and e-mail come from the current session, not the
    /// request.
    /// </summary>
    private void __handleSavePasswordDirect()
    {
      //check session active
      CheckSession();


      int vFormDefId = CUUtility.__ToInt(Request["formDefId"]);
      Renmenex.SessionState.CUSessionState vSession = Renmenex.SessionState.CUSessionState.CurrentSessionState;
      string vUserName = vSession._UserEmail;
      int vUserId = vSession._UserId;

      string vMessageToUser = "";

      string vOldPassword = CUUtility.__ToString(Request["OldPassword"]);
      string vNewPassword = CUUtility.__ToString(Request["NewPassword"]);
      string vNewPasswordConfirm = CUUtility.__ToString(Request["NewPasswordConfirm"]);


      if (!string.IsNullOrEmpty(vOldPassword) && !string.IsNullOrEmpty(vNewPassword) && vNewPassword == vNewPasswordConfirm)
      {
        //validate password before save it
        bool vValidPassword = Renmenex.ContentUpdate.WebServices.SecurePagesLogin.UserAccount.ValidatePassword(vFormDefId, vNewPassword, vUserName, 0, out vMessageToUser);

        string vNewPasswordreEncrypted = Renmenex.Utility.CUSecurity.__Encrypt(vNewPassword, Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper.SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));
        // The old password is encrypted with the same key so SavePasswordDirect can compare it
        // with the stored value.
        vOldPassword = Renmenex.Utility.CUSecurity.__Encrypt(vOldPassword, Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper.SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));
        bool vPasswordSaved = false;
        if (vValidPassword)
        {
          vPasswordSaved = Renmenex.ContentUpdate.WebServices.SecurePagesLogin.DataAccess.DataService.SavePasswordDirect(vUserId, vFormDefId, vNewPasswordreEncrypted, vOldPassword);
          // A false result from SavePasswordDirect is reported as a wrong old password.
          litMessage.Text = vPasswordSaved ? "Das Passwort wurde ge&auml;ndert. Bitte geben Sie ab jetzt das neue Passwort ein." : "Das alte Passwort ist nicht korrekt";

        }
        else
        {
          litMessage.Text = vMessageToUser;
        }

        // After a successful save the submit button is hidden and the anchor is changed to lead to
        // the start page.
        btLogin.Visible = !vPasswordSaved;
        btnGoToLogin.Visible = !btLogin.Visible;
        btnGoToLogin.HRef = "../deu/startseite.aspx";
        btnGoToLogin.InnerText = "Zur Startseite";
      }
      else
      {
        litMessage.Text = "Die beiden Passwörter stimmen nicht überein";
      }

      //show infor message
      trLoginMessage.Visible = true;
    }

    /// <summary>
    /// Step 4: only the username row stays visible.
    /// </summary>
    private void __handleRequestPassword()
    {
      trLoginPassword.Visible = trNewPassword.Visible = trNewPasswordConfirm.Visible = trEmail.Visible = false;
      trLoginUsername.Visible = true;
      btLogin.Value = "Passwort bestellen";
      
      // Without a username the form is only shown; no request is sent.
      if (!string.IsNullOrEmpty(_rLoginUsername))
      {
        int vFormDefId = 1;
        string vResultDesc = SendPasswordRequest(vFormDefId, _rLoginUsername);

        // Success is detected by the substring "true," in the unwrapped service response; an
        // exception message returned by SendPasswordRequest normally fails this check.
        if(vResultDesc.Contains("true," ))
        {
          litMessage.Text = "Danke für Ihre Anfrage. Sie erhalten in Kürze einen Link per E-Mail um Ihr Passwort zurück zu setzen.";
          btLogin.Visible = false;
          btnGoToLogin.Visible = !btLogin.Visible;          
        }
        else
        {
          btLogin.Visible = true;
          btnGoToLogin.Visible = !btLogin.Visible;
          litMessage.Text = "Anfrage fehlgeschlagen: Mit dieser E-Mail ist kein aktiver User erkannt worden.";
        }

        trLoginMessage.Visible = true;
      }
    }

    //translate for using in portal 
    private void __LoadLabelLogin()
    {
      //get session
      Renmenex.SessionState.CUSessionState vSession = Session["CUSessionState"] as Renmenex.SessionState.CUSessionState;

      // Texts come from the container named "LoginContainerPublic" in the session user's language,
      // looked up by field key.
      Container vContainer = new Container();
      vContainer.LanguageCode = vSession._UserLanguageId;
      vContainer.LoadByName("LoginContainerPublic");

      litLoginHeadline.Text = vContainer.Fields["headlineRightColumn"].Value;
      litUsername.Text = vContainer.Fields["username"].Value;
      litPassword.Text = vContainer.Fields["password"].Value;
      // Preset to the failure text but stays hidden until a handler sets trLoginMessage visible.
      litMessage.Text = vContainer.Fields["LoginFailed"].Value;
      btLogin.Value = Server.HtmlDecode(vContainer.Fields["button"].Value);

      spanLoginUsername.Attributes.Add("title", vContainer.Fields["UsernameRequired"].Value);
      spanLoginPassword.Attributes.Add("title", vContainer.Fields["PasswordRequired"].Value);
    }

    /// <summary>
    /// Init runs before Load, so every Session["CUSessionState"] read in Page_Load and the handlers
    /// finds an object.
    /// </summary>
    protected void Page_Init(object sender, System.EventArgs e)
    {
      #region not logined check
      if (Session["CUSessionState"] == null)
      {
        // Create new objekt.
        Renmenex.SessionState.CUSessionState vSession = new Renmenex.SessionState.CUSessionState();
        Session["CUSessionState"] = vSession;
      }
      #endregion
    }

    /// <summary>
    /// Reads a stream to its end into a growing buffer and returns an array trimmed to exactly the
    /// bytes read.
    /// </summary>
    public static byte[] ReadToEnd(System.IO.Stream stream)
    {
      long originalPosition = stream.Position;

      byte[] readBuffer = new byte[4096];

      int totalBytesRead = 0;
      int bytesRead;

      // Each Read fills only the unused tail of the buffer; the loop ends when Read returns 0.
      while ((bytesRead = stream.Read(readBuffer, totalBytesRead, readBuffer.Length - totalBytesRead)) > 0)
      {
        totalBytesRead += bytesRead;

        // When the buffer is full, one extra byte is read to see whether more data exists; only
        // then is the buffer doubled and that byte appended. E.g. exactly 4096 bytes: the probe
        // returns -1, the next Read asks for 0 bytes and returns 0, and the full buffer is
        // returned as is.
        if (totalBytesRead == readBuffer.Length)
        {
          int lastByte = stream.ReadByte();
          if (lastByte != -1)
          {
            byte[] biggerBuffer = new byte[readBuffer.Length * 2];
            System.Buffer.BlockCopy(readBuffer, 0, biggerBuffer, 0, readBuffer.Length);
            System.Buffer.SetByte(biggerBuffer, totalBytesRead, unchecked((byte)lastByte));
            readBuffer = biggerBuffer;
            totalBytesRead++;
          }
        }
      }

      byte[] returnBuffer = readBuffer;
      // E.g. a 5000-byte stream ends in an 8192-byte buffer and is copied into a 5000-byte array
      // here.
      if (readBuffer.Length != totalBytesRead)
      {
        returnBuffer = new byte[totalBytesRead];
        System.Buffer.BlockCopy(readBuffer, 0, returnBuffer, 0, totalBytesRead);
      }

      return returnBuffer;

    }

    /// <summary>
    /// Posts a form-encoded password request to the web service and returns the body with the JSON
    /// "d" wrapper removed, or the exception message on failure.
    /// </summary>
    private string SendPasswordRequest(int formDefId, string username)
    {
      try
      {

        
       HttpWebRequest request = WebRequest.Create(webServiceRoot + "RequestPasswordNoScript") as HttpWebRequest;

       

        request.Method = "POST";
        request.ContentType = "application/x-www-form-urlencoded";
        request.Referer = Context.Request.Url.AbsoluteUri.ToString();

        string datastring = String.Format("formDefId={0}&username={1}&languageId={2}",
          formDefId, Uri.EscapeDataString(username), 0);

        ASCIIEncoding encoding = new ASCIIEncoding();
        byte[] streambytes = encoding.GetBytes(datastring);
        request.ContentLength = streambytes.Length;

        //write datastring to post
        if (request.Method == "POST")
        {
          using (Stream stream = request.GetRequestStream())
          {
            stream.Write(streambytes, 0, streambytes.Length);
          }
        }

        using (HttpWebResponse resp = request.GetResponse() as HttpWebResponse)
        {
          using (StreamReader sr = new StreamReader(resp.GetResponseStream()))
          {
            String returnString = sr.ReadToEnd();

            // Unwraps a string result, e.g. {"d":"{\"ok\":true,\"x\":1}"} becomes
            // {"ok":true,"x":1}.
            string returnUrl = returnString.Replace("{\"d\":\"", "").Replace("}\"}", "}").Replace("\\\"", "\"");
        
            return returnUrl;
          }
        }
      }
      catch (Exception ex)
      {
          
        // The message is both written to the page output and returned to the caller.
        Context.Response.Write(ex.Message);
        return ex.Message;
      }
    }


    /// <summary>
    /// Response.Redirect with one argument ends the response, so code after a failed check does not
    /// run.
    /// </summary>
    private void CheckSession()
    {
    Renmenex.SessionState.CUSessionState _current = Renmenex.SessionState.CUSessionState.CurrentSessionState;
      if (_current._UserId < 0)
      Response.Redirect("../default_noscript.aspx");
    }
    

  }
}
