/*
 * Keeps one web user's login state, profile and access rights, and stores itself in the ASP.NET
 * session under a fixed key. Callers set credentials through the write-only properties or the
 * login overloads, all of which run one private routine. That routine calls a login stored
 * procedure, copies the first row of its last result table into the profile fields, and fetches a
 * web-service token. Optionally it reloads topic rights and subscriber status by contact id, then
 * records the attempt in a lock check that can still refuse the login. Rights checks, the XML ACL
 * test and the join/leave area methods all read or edit one '#'-delimited topic-id string built at
 * login, so they only give meaningful answers after a successful login.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Data;
using System.Web;
using System.Configuration;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;
using System.Xml;
using Renmenex.Utility;
using System.Collections.Generic;
using Renmenex.ContentUpdate;
namespace Renmenex.SessionState{
  #region Documentation
  //************************************************
  //
  // -Klassenname:  CUSessionState
  //
  // -Beschreibung: CU SessionState 
  //                Behandlung von SessionStates bei der Anmeldung und Überprüfung 
  //
  // -Parameters:   
  //
  //************************************************
  #endregion Documentation
  public class CUSessionState{
    #region Session Content
    //Session
    int    gsUserId                          = 0;
    /// <summary>
    /// Only written through _UserLanguage; the login routine fills the numeric language id but
    /// never this text.
    /// </summary>
    string gsUserLanguage                    = "";
    int    gsUserLanguageId                  = 0;
    string gsUserFirstName                   = "";
    string gsUserLastName                    = "";
    string gsUserName                        = "";
    string gsUserEmail                       = "";
    int    gsUserContactTypeId               = 0;
    int    gsUserSalutationId                = 0;
    int    gsUserSalutationLongId            = 0;
    int    gsUserTitleId                     = 0;
    string gsUserMiddleName                  = "";
    string gsUserAdress1                     = "";
    string gsUserPostbox                     = "";
    string gsUserPostalCode                  = "";
    string gsUserCity                        = "";
    string gsUserRegion                      = "";
    int    gsUserRegionId                    = 0;
    string gsUserDistrict                    = "";
    int    gsUserDistrictId                  = 0;
    int    gsUserCountryCode                 = 0;
    string gsUserDateOfBirth                 = "";
    int    gsUserSexId                       = 0;
    string gsUserCode                        = "";
    string gsUserPhone                       = "";
    /// <summary>
    /// Both dates stay at 1 January 1900 until a successful login copies them from the result row,
    /// so that value means "not loaded".
    /// </summary>
    System.DateTime 
           gsUserDateSubscriber              = new DateTime(1900,1,1);
    System.DateTime 
           gsUserDateLastLogin               = new DateTime(1900,1,1);
    int    gsUserCategoryId                  = 0;
    int    gsUserCategoryTopicId             = 0;
    /// <summary>
    /// Searched by the obsolete category checks, which wrap the id as "#id#", so "#12#" matches
    /// "#3#12#" but not "#112#".
    /// </summary>
    string gsUserCategoryIds                 = "";       //Delimiter #
    /// <summary>
    /// Set at login, replaced in extended mode, grown by __JoinArea and cut by __LeaveArea; the
    /// topic-right checks and __hasRight search this one string.
    /// </summary>
    string gsUserCategoryTopicIds            = "";       //Delimiter #
    int    gsCompanyId                       = 0;
    string gsCompanyName                     = "";
    string gsUserSalutation;
    List<string> gsUserCategoryTopicIdList;
    /// <summary>
    /// Filled by __loadACL; while it is null, __hasRight returns false for every right name.
    /// </summary>
    XmlDocument xdoc;
    /// <summary>
    /// Created on the first __JoinArea call; maps each joined dimension id to the exact text it
    /// contributed, so __LeaveArea can remove that same text again.
    /// </summary>
    Dictionary<int, string> _secureDimension;
    /// <summary>
    /// A configuration key name, not a URL; its value is the base address used to build the token
    /// request and delete URLs.
    /// </summary>
    public const string WebServiceDocumentManagerRoot = "WebServiceDocumentManagerRoot";
    //shared secret of the token service, from the setting of that name (no default)
    public static string TokenGeneratorToken { get { return ConfigurationManager.AppSettings["TokenGeneratorToken"]; } }
    /// <summary>
    /// Session key under which a successful login stores this instance and CurrentSessionState
    /// looks it up again.
    /// </summary>
    public const string SessionStateIdentification="CUSessionState";
    #endregion Session Content
    #region Function Content
    //Function
    string gsLoginUserName                   = "";
    string gsLoginUserPassword               = "";
    bool   gsBypassPassword                  = false;            //Spezial Option Bypass the User Passwort Check
    string gsLoginUserEmail                  = "";
    string gsLoginUserHostAddress            = "";
    string gsLoginUrl                        = "";
    /// <summary>
    /// Only a successful login sets it true; the _Login setter can clear it but never set it.
    /// </summary>
    bool   gsLogin                           = false;             //Login after call is false 
    int    gsLoginUserSetCategoryId          = 0;                //Category id for checking
    bool   gsLoginBeforeEnter                = false;            //Registration also to be done before enter to area
    /// <summary>
    /// Each login attempt resets this text, then diagnostics are appended to it, such as the result
    /// table count and any error; other methods only append.
    /// </summary>
    string gsLoginErrorMessage               = "No Error initial";
    bool   gsLoginError                      = false;            //No error reported - false
    bool   gsLoginErrorLog                   = true;             //Error to be to logged in file 
    /// <summary>
    /// Captured when the object is constructed, not when a login succeeds.
    /// </summary>
    System.DateTime 
           gsLoginDateTime                   = System.DateTime.Now;
    string gsLoginUrlReferrer                = string.Empty;     //Give URL from Login (e.g. registration process)
    string gsUrlReferrer                     = string.Empty;     //Give URL from Page
    /// <summary>
    /// Passed both to the login procedure and to CheckLockLogin; the NL_FORM row with this id also
    /// supplies the lock message.
    /// </summary>
    int    gsLoginCheckCategoryFormId        = 0;                //FormId in which User Database saved. BlockingUnsuccessfullyLogin and BlockingUnsuccessfullyLoginMessage to be set
    bool   gsLockLogin                       = false;            //Dependent from gsLoginCheckCategoryFormId.Login is false
    string gsLockLoginMessage                = string.Empty;
    #endregion Function Content
    #region Individual Content
    //Individual
    bool   gsRightIsMember                   = false;             //User is Member = true - non Member = false
    bool   gsRightIsSubscriber               = false;             //User is Subscriber = true - non Subscriber = false
    System.DateTime 
           gsAccountDatePaidTo               = new DateTime(1900,1,1);
    /// <summary>
    /// Copied from the login row and exposed read-only through _AccountPaymentStatus.
    /// </summary>
    int    gsAccountPaymentStatus            = 0;
    #endregion Individual Content
    #region Other Content
    //Other
    int    gsSetFormId                       = 0;                //Loginform to be registred
    /// <summary>
    /// When non-empty it is used as the base URL instead of the form's FormularUrl setting.
    /// </summary>
    string gsSetUrl                          = "";
    string _mUrl                             = "";               //save the URL from Settings ->FormularUrl
    /// <summary>
    /// Also receives the out message from the log writer on every __Log call, so it usually holds
    /// the last logging outcome.
    /// </summary>
    string gsErrorMessage                    = "";               //Error Message of this Class
    bool   gsError                           = false;            //Errors reported
    /// <summary>
    /// Stays -1 until UserStatus reads contact_id; both extended retrievals send this id, so
    /// UserStatus must run before them.
    /// </summary>
    int    gsContactId                       = -1;              //ContactId of user in NetLetter
    /// <summary>
    /// Stays -1 unless the subscriber-status query returns a row; a value that cannot be parsed
    /// becomes 0.
    /// </summary>
    int    gsSubScriberStatusId              = -1;
    int    gsDayToExpiration                 = -1;
    /// <summary>
    /// Filled by UserStatus only in extended mode; login there succeeds only for the values 2 or 3.
    /// </summary>
    int    gsUserContactStatusId             = -1;
    /// <summary>
    /// Stays "_" when the token request fails, because those errors are swallowed.
    /// </summary>
    string gsTokenForWSAuthentication = "_";
    #endregion Other Content
    #region constructor

    /// <summary>
    /// The field initializer already sets the same value, so construction leaves every field at its
    /// declared default.
    /// </summary>
    public CUSessionState(){
      gsLoginErrorLog                        = true;          //Error to be always logged 
    }
    #endregion constructor
    #region func. __Login
    //***********************************************************************************************
    //
    // -Function Name: __Login
    //
    // -Function Use:  Set the SessionState
    //
    // -Parameters:    
    //
    //***********************************************************************************************
    private bool __Login(){

      // Reset first so the message describes only this attempt; later steps append to it.
      gsLoginErrorMessage                    = "No Error Login";
      try{
        // Needs a user name or an email, plus a password unless the bypass flag is set. For
        // example, name "anna", empty email, empty password and bypass false fail the test, so no
        // database call is made.
        if(((!gsLoginUserName.Equals(""))  ||  (!gsLoginUserEmail.Equals("")))     //Neither a Name
            && (!gsLoginUserPassword.Equals("")  ||  gsBypassPassword)){           //Nor a Password
          //Create SessionState -------------------------------------------------------------------      
          //Write SQL Call---
          SqlParameter[] myArrayParameter = {
                 new SqlParameter("@aLoginUserName",          SqlDbType.NVarChar, 50),
                 new SqlParameter("@aLoginUserPassword",      SqlDbType.NVarChar, 50),
                 new SqlParameter("@aLoginUserEmail",         SqlDbType.NVarChar, 128),
                 new SqlParameter("@aCategoryId",             SqlDbType.Int),
                 new SqlParameter("@aLoginUserHostAddress",   SqlDbType.NVarChar, 50),
                 new SqlParameter("@aBypassPassword",         SqlDbType.Bit),
                 new SqlParameter("@aLoginCheckCategoryFormId",SqlDbType.Int)
                                       };
          // Values go in by array index, so the order must match the parameter declarations above.
          myArrayParameter[0].Value              = gsLoginUserName;
          myArrayParameter[1].Value              = gsLoginUserPassword;
          myArrayParameter[2].Value              = gsLoginUserEmail;
          myArrayParameter[3].Value              = gsLoginUserSetCategoryId;
          myArrayParameter[4].Value              = gsLoginUserHostAddress;
          myArrayParameter[5].Value              = gsBypassPassword;
          myArrayParameter[6].Value              = gsLoginCheckCategoryFormId;

          __Log("aLoginUserName",        gsLoginUserName);
          // Only a mask is logged, so the password text never reaches the log.
          __Log("aLoginUserPassword",    string.IsNullOrEmpty(gsLoginUserPassword) ? "" : "***");
          __Log("aLoginUserEmail",       gsLoginUserEmail);
          __Log("aCategoryId",           gsLoginUserSetCategoryId.ToString());
          __Log("aLoginUserHostAddress", gsLoginUserHostAddress.ToString());
          __Log("aBypassPassword",       gsBypassPassword.ToString());
          __Log("aLoginCheckCategoryFormId",gsLoginCheckCategoryFormId.ToString());

          // Runs the login stored procedure on the shared connection from DBManager; any SQL error
          // jumps to the catch block below and fails the login.
          DataSet ds                             = SqlHelper.ExecuteDataset(Renmenex.SessionState.DBManager.GetConnection(), CommandType.StoredProcedure, "_udsp_HandleLogin", myArrayParameter);
        
          // The procedure may return several result sets and only the last one is read; with three
          // tables this is Tables[2].
          DataView myDataView                    = new DataView(ds.Tables[ds.Tables.Count-1]);  //The last result table
          gsLoginErrorMessage += "TBC " + ds.Tables.Count.ToString() + Environment.NewLine;          
          // A new DataView is never null, so in practice only an empty last table sends control to
          // the no-entry branch.
          if(myDataView != null && !myDataView.Count.Equals(0)){
            //There is an User - save into SessionState ----------------------------------------------


            gsUserId                             = SessionStateUtility.ToInt32(myDataView[0]["UserId"]);
            // Only the first row is used even if several match; SessionStateUtility converts each
            // column value to the field's type.
            gsUserLanguageId                     = SessionStateUtility.ToInt32(myDataView[0]["UserLanguageId"]);

            gsUserSalutation                     = SessionStateUtility.ToString(myDataView[0]["UserSalutation"]);
            gsUserFirstName                      = SessionStateUtility.ToString(myDataView[0]["UserFirstName"]);
            gsUserLastName                       = SessionStateUtility.ToString(myDataView[0]["UserLastName"]);
            gsUserEmail                          = SessionStateUtility.ToString(myDataView[0]["UserEmail"]);
            gsUserName                           = SessionStateUtility.ToString(myDataView[0]["UserName"]);
            gsUserContactTypeId                  = SessionStateUtility.ToInt32(myDataView[0]["UserContactTypeId"]);
            gsUserSalutationId                   = SessionStateUtility.ToInt32(myDataView[0]["UserSalutationId"]);
            gsUserSalutationLongId               = SessionStateUtility.ToInt32(myDataView[0]["UserSalutationLongId"]);
            gsUserTitleId                        = SessionStateUtility.ToInt32(myDataView[0]["UserTitleId"]);
            gsUserMiddleName                     = SessionStateUtility.ToString(myDataView[0]["UserMiddleName"]);
            gsUserAdress1                        = SessionStateUtility.ToString(myDataView[0]["UserAdress1"]);
            gsUserPostbox                        = SessionStateUtility.ToString(myDataView[0]["UserPostbox"]);
            gsUserPostalCode                     = SessionStateUtility.ToString(myDataView[0]["UserPostalCode"]);
            gsUserCity                           = SessionStateUtility.ToString(myDataView[0]["UserCity"]);
            gsUserRegion                         = SessionStateUtility.ToString(myDataView[0]["UserRegion"]);
            gsUserRegionId                       = SessionStateUtility.ToInt32(myDataView[0]["UserRegionId"]);
            gsUserDistrict                       = SessionStateUtility.ToString(myDataView[0]["UserDistrict"]);
            gsUserDistrictId                     = SessionStateUtility.ToInt32(myDataView[0]["UserDistrictId"]);
            gsUserCountryCode                    = SessionStateUtility.ToInt32(myDataView[0]["UserCountryCode"]);
            gsUserDateOfBirth                    = SessionStateUtility.ToString(myDataView[0]["UserDateOfBirth"]);
            gsUserSexId                          = SessionStateUtility.ToInt32(myDataView[0]["UserSexId"]);
            gsUserCode                           = SessionStateUtility.ToString(myDataView[0]["UserCode"]);
            gsUserPhone                          = SessionStateUtility.ToString(myDataView[0]["UserPhone"]);
            // The result columns are named UserSubscriberDate and UserLastLoginDate, not after the
            // fields.
            gsUserDateSubscriber                 = SessionStateUtility.ToDateTime(myDataView[0]["UserSubscriberDate"]);
            gsUserDateLastLogin                  = SessionStateUtility.ToDateTime(myDataView[0]["UserLastLoginDate"]);
            gsUserCategoryIds                    = SessionStateUtility.ToString(myDataView[0]["UserTopicsIds"]);       //NL_Contact_Topics
            gsUserCategoryTopicIds               = SessionStateUtility.ToString(myDataView[0]["UserCategoryTopicIds"]);       //NL_Contact_Categories_Topics
            gsAccountPaymentStatus               = SessionStateUtility.ToInt32(myDataView[0]["AccountPaymentStatus"]);
            gsAccountDatePaidTo                  = SessionStateUtility.ToDateTime(myDataView[0]["AccountDatePaidTo"]);
            gsCompanyId                          = SessionStateUtility.ToInt32(myDataView[0]["CompanyId"]);
            gsCompanyName                        = SessionStateUtility.ToString(myDataView[0]["CompanyName"]);
            // Maps the numeric right: 4 sets only the subscriber flag, 5 sets only the member
            // flag, and any other value clears both.
            int myUserRightId                    = SessionStateUtility.ToInt32(myDataView[0]["UserRightId"]);
            if(myUserRightId.Equals(4))
              gsRightIsSubscriber                = true;
            else if (myUserRightId.Equals(5))
              gsRightIsMember                    = true;
            else{
              gsRightIsSubscriber                = false;
              gsRightIsMember                    = false;
            }

            // Written before the token request, the extended checks and the lock check, so it logs
            // that a user row was found, not the final outcome.
            __Log("__Login"                        , "Login true");

            //Save Login Session----

            HandleTokenIssueingFromWS(gsUserId);

            // The instance goes into the session before the extended and lock checks, and those
            // checks can still set gsLogin back to false.
            HttpContext.Current.Session[SessionStateIdentification] = this;
            gsLogin                              = true;
            gsLoginError                         = false;    //No Error
            // Extended mode is on when the setting is "1" or "true" in any letter case; otherwise
            // the category-topic ids from the login row stay as they are.
            string _aSetting = Renmenex.ContentUpdate.Utility.GetSettingValue("UseExtendedSessionState");
            if ((_aSetting.Equals("1"))||(_aSetting.Equals("true", System.StringComparison.OrdinalIgnoreCase))){
                // UserStatus also sets gsContactId, which the two following retrievals send to
                // their procedures, so this call must come first.
                gsUserContactStatusId = UserStatus(gsUserName);
                // Only contact status 2 or 3 keeps the login; any other status, including -1 when
                // no contact row exists, clears gsLogin.
                if ((gsUserContactStatusId == 2) || (gsUserContactStatusId == 3))
                {
                    retrieveExtendedCategoryTopicIds();
                    retrieveExtendedSubScriberStatus();
                    // Reasserted because gsLogin was already set above; both retrievals can throw,
                    // which ends in the catch block with false.
                    gsLogin = true;
                }
                else {
                    gsLogin = false;
                }

            }

            // Reports this attempt with the current gsLogin value, so the lock check sees whether
            // the earlier steps succeeded.
            CheckLockLogin();

            // A lock overrides every earlier success, and gsLoginError is raised so callers can
            // read _LockLoginMessage.
            if(gsLockLogin)
            {
                gsLogin      = false;
                gsLoginError = true;
            }
              
            // The return value equals gsLogin after the extended and lock checks, not just after
            // the user row was found.
            return gsLogin;

          }else{
              // A failed lookup is also reported to the lock check, with gsLogin still at its
              // earlier value, so failed attempts are counted.
              CheckLockLogin();

            __Log("__Login"                        , "!!!No Database Entry!!!");  
            // A user id of -1 marks a failed attempt here and in the other failure branches.
            gsUserId                             = -1;
            gsLoginError                         = true; 
            gsLoginErrorMessage                 += "!!!No Database Entry!!!" + Environment.NewLine;
            return false;
          }

        }else{

          // This branch leaves gsLoginError unchanged and makes no database call.
          __Log("__Login"                        , "!!!Please set _LoginUserName or _LoginUserEmail" + 
                                                   " and _LoginUserPassword!!!");  

          gsUserId                               = -1;
          gsLoginErrorMessage                   += "!!!Please set _LoginUserName or _LoginUserEmail" + 
                                                   " and _LoginUserPassword!!!" + Environment.NewLine;
          return false;
        }
      
      }catch(Exception e){

          // Any exception in the steps above, including those from the extended retrievals, turns
          // into a false result with the message appended.
          __Log("__Login"                        , "Exception: " + Environment.NewLine +e.Message);  

          gsUserId                               = -1;
          gsLoginError                           = true; 
          gsLoginErrorMessage                   += "__Login.Exception: " + Environment.NewLine + e.Message;
          return false;
      }    
    }//__Login
    #endregion func. __Login
    #region Public Function

    #region func. __LoginByUsername
    //***********************************************************************************************
    //
    // -Function Name: __LoginByUsername
    //
    // -Function Use:  Set the SessionState by Username
    //
    // -Parameters:    
    //
    //***********************************************************************************************
    public bool __LoginByUsername(){

      // Uses whatever credentials were set earlier through the _LoginUserName, _LoginUserEmail and
      // _LoginUserPassword properties.
      return __Login();

    }//__LoginByUsername

    //***********************************************************************************************
    //
    // -Function Name: __LoginByUsername
    //
    // -Function Use:  Set the SessionState by Username
    //
    // -Parameters:    _aLoginUserName, _aLoginUserPassword
    //
    //***********************************************************************************************
    public bool __LoginByUsername(string _aLoginUserName, string _aLoginUserPassword){
      // Clears any host address left from an earlier call, so it is not sent with these
      // credentials.
      gsLoginUserHostAddress = "";
      gsLoginUserName     = _aLoginUserName;
      gsLoginUserPassword = _aLoginUserPassword;
      return __Login();      
      
    }//__LoginByUsername
    //***********************************************************************************************
    //
    // -Function Name: __LoginByUsername
    //
    // -Function Use:  Set the SessionState by Username
    //
    // -Parameters:    _aLoginUserName, _aLoginUserPassword
    //
    //***********************************************************************************************
    public bool __LoginByUsername(string _aLoginUserName, string _aLoginUserPassword, string _aUserHostAddress){
      // The host address is passed to the login procedure and written into every log entry.
      gsLoginUserHostAddress      = _aUserHostAddress;
      gsLoginUserName             = _aLoginUserName;
      gsLoginUserPassword         = _aLoginUserPassword;

      return __Login();      
      
    }//__LoginByUsername
    #endregion func. __LoginByUsername
    #region func. __LoginByEmail
    //***********************************************************************************************
    //
    // -Function Name: __LoginByEmail
    //
    // -Function Use:  Set the SessionState by Email and Password
    //
    // -Parameters:    
    //
    //***********************************************************************************************
    public bool __LoginByEmail(){

      // Same routine as the username path; the procedure receives both name and email, whichever
      // of them were set.
      return __Login();
    }//__LoginByEmail

    //***********************************************************************************************
    //
    // -Function Name: __LoginByEmail
    //
    // -Function Use:  Set the SessionState by Email and Password
    //
    // -Parameters:    _aLoginUserEmail, _aLoginUserPassword
    //
    //***********************************************************************************************
    public bool __LoginByEmail(string _aLoginUserEmail, string _aLoginUserPassword){
      // Only the email and password are replaced; a user name set earlier on this instance is
      // still sent as well.
      gsLoginUserHostAddress = "";
      gsLoginUserEmail                      = _aLoginUserEmail;
      gsLoginUserPassword                   = _aLoginUserPassword;
      return __Login();
      
    }//__LoginByEmail
    //***********************************************************************************************
    //
    // -Function Name: __LoginByEmail
    //
    // -Function Use:  Set the SessionState by Email and Password
    //
    // -Parameters:    _aLoginUserEmail, _aLoginUserPassword, _aUserHostAddress
    //
    //***********************************************************************************************
    public bool __LoginByEmail(string _aLoginUserEmail, string _aLoginUserPassword, string _aUserHostAddress){
      // Sets the host address before the credentials; all three values go straight into the login
      // procedure parameters.
      gsLoginUserHostAddress     = _aUserHostAddress;
      gsLoginUserEmail           = _aLoginUserEmail;
      gsLoginUserPassword        = _aLoginUserPassword;
      return __Login();
      
    }//__LoginByEmail
    #endregion func. __LoginByEmail

    #region func. __CheckUserCategoryRight
    //***********************************************************************************************
    //
    // -Function Name: __CheckUserCategoryRight
    //
    // -Function Use:  given a value of rightCode, checks if the logged in user has that right(s)
    //
    // -Parameters:    
    //
    //***********************************************************************************************
    [Obsolete("Use __CheckUserCategoryTopicRight() instead.")]
    public bool __CheckUserCategoryRight(){

      // Uses gsUserCategoryId, which this class never assigns after its initial 0, so the search
      // text becomes "#0#".
      return __CheckUserCategoryRight(gsUserCategoryId.ToString());

    }//__CheckUserCategoryRight
    [Obsolete("Use __CheckUserCategoryTopicRight() instead.")]
    public bool __CheckUserCategoryRight(int _aCategoryId){

      // Converts the number to text and defers to the string overload, which adds the '#'
      // delimiters.
      return __CheckUserCategoryRight(_aCategoryId.ToString());

    }//__CheckUserCategoryRight
    [Obsolete("Use __CheckUserCategoryTopicRight() instead.")]
    public bool __CheckUserCategoryRight(string _aCategoryId){

      // Example: "12" becomes "#12#", found in "#3#12#" but not in "#112#".
      _aCategoryId                = "#" + _aCategoryId + "#";

      if (gsUserCategoryIds.Contains(_aCategoryId))
        return true;
      return false;

    }//__CheckUserCategoryRight
    #endregion func. __CheckUserCategoryRight
    #region func. __CheckUserCategoryTopicRight
    //***********************************************************************************************
    //
    // -Function Name: __CheckUserCategoryTopicRight
    //
    // -Function Use:  given a value of rightCode, checks if the logged in user has that right(s)
    //
    // -Parameters:    
    //
    //***********************************************************************************************
    public bool __CheckUserCategoryTopicRight(){

      // Uses gsUserCategoryTopicId, which stays 0 unless set elsewhere, so the search text is
      // built from "0".
      return __CheckUserCategoryTopicRight(gsUserCategoryTopicId.ToString());

    }//__CheckUserCategoryTopicRight
    public bool __CheckUserCategoryTopicRight(int _aCategoryTopicId){

      // Converts the number to text and defers to the string overload, which picks the delimiter
      // format.
      return __CheckUserCategoryTopicRight(_aCategoryTopicId.ToString());

    }//__CheckUserCategoryTopicRight
    public bool __CheckUserCategoryTopicRight(string _aCategoryTopicId){
      // The setting is read on every call. In extended mode the entries look like "#topic||right",
      // so "12" becomes "#12||"; otherwise it becomes "#12#".
      string _mSetting = Renmenex.ContentUpdate.Utility.GetSettingValue("UseExtendedSessionState");
      if ((_mSetting.Equals("1")) || (_mSetting.Equals("true", System.StringComparison.OrdinalIgnoreCase)))
        _aCategoryTopicId = "#" + _aCategoryTopicId + "||";
      else  //no right- bit set
        _aCategoryTopicId                = "#" + _aCategoryTopicId + "#";

      // A plain substring test on the current topic string, including any text added by
      // __JoinArea.
      if (gsUserCategoryTopicIds.Contains(_aCategoryTopicId))
        return true;
      return false;

    }//__CheckUserCategoryTopicRight
    #endregion func. __CheckUserCategoryTopicRight

    #region func. __GetUserLinkProfil
    //***********************************************************************************************
    //
    // -Function Name: __GetUserLinkProfil
    //
    // -Function Use:  Get an URL  to the Profil of the logged in User
    //                  depends on gsSetFormId or gsSetUrl (gsSetFormId>0 gsSetUrl=="")   
    //
    // -Parameters:    
    //
    //***********************************************************************************************
    public string __GetUserLinkProfil(){

      // Needs a successful login and a non-zero form id; otherwise the error text is returned in
      // place of a URL.
      if(gsLogin && !gsSetFormId.Equals(0)){

        // Cleared so that a URL from an earlier call cannot leak into this one.
        _mUrl                                = "";

        StringBuilder _mStringBuilder        = new StringBuilder();

        string _mGetUserLinkProfil           = "";

        //1.   //with uniform reference firstly the right URL is created
        if(!gsSetUrl.Equals(""))             //prefer the gsSetUrl Public Function
          _mUrl                              = gsSetUrl;
        else{                                //than the gsSetForm Public Function
          // Loads the content field set named "nl_common_A_" plus the form id, and reads its
          // FormularUrl value as the base URL.
          Field myField                      = new Field();

          myField.LoadByName("nl_common_A_" + gsSetFormId);        
        
         _mUrl                               = myField.Fields["FormularUrl"].Plaintext;

          // The placeholder keeps the link visibly broken instead of silently pointing at an empty
          // address.
          if(_mUrl.Equals(""))
            _mUrl                            = "!FormularUrl is missing!";
        }
            
        // Adds a scheme only when the text does not already start with "http", which also covers
        // "https".
        if (!_mUrl.StartsWith("http"))
          _mStringBuilder.Append("http://");

        _mStringBuilder.Append(_mUrl);

        // A base without a trailing slash or page name gets "/nlpro.aspx", a base ending in '/'
        // gets "nlpro.aspx", and one naming an .asp, .aspx or .html page is kept as it is.
        if(!_mUrl.EndsWith("/")  &&  !_mUrl.Contains(".asp")  &&  !_mUrl.Contains(".aspx")  &&  !_mUrl.Contains(".html"))
          _mStringBuilder.Append("/nlpro.aspx");

        else if(_mUrl.EndsWith("/"))
          _mStringBuilder.Append("nlpro.aspx");

        // Adds '?' when there is no query yet, or '&' when a query exists and does not already end
        // in '?', '&' or "&amp;".
        if (!_mUrl.Contains("?"))  
          _mStringBuilder.Append("?");

        else if(_mUrl.Contains("?") && !_mUrl.EndsWith("?") && !_mUrl.EndsWith("&") && !_mUrl.EndsWith("&amp;"))
          _mStringBuilder.Append("&");

        // Each of fi, co and ci is added only if the base URL does not already carry it, so a
        // stored URL can fix any of them.
        if(!_mUrl.Contains("?fi=") && !_mUrl.Contains("&fi=") && !_mUrl.Contains("&amp;fi=")){
          _mStringBuilder.Append("fi=");        
          _mStringBuilder.Append(gsSetFormId);
          _mStringBuilder.Append("&");
        }

        if(!_mUrl.Contains("?co=") && !_mUrl.Contains("&co=") && !_mUrl.Contains("&amp;co=")){
          _mStringBuilder.Append("co=");     //content identification
          _mStringBuilder.Append(gsUserCode);
          _mStringBuilder.Append("&");
        }
        
        if(!_mUrl.Contains("?ci=") && !_mUrl.Contains("&ci=")  && !_mUrl.Contains("&amp;ci=")){
          _mStringBuilder.Append("ci=");
          _mStringBuilder.Append(gsUserId);
        }
        _mGetUserLinkProfil                  = _mStringBuilder.ToString();
        // The finished link is logged with the current login fields.
        __Log("__GetUserLinkProfil", _mGetUserLinkProfil);
        return  _mGetUserLinkProfil;

      }else{

        // The whole accumulated error text is returned, so earlier login messages appear in it
        // too.
        gsLoginErrorMessage                 += " ! Please first Login before you call this function and SetFormId ! " + Environment.NewLine;
        return gsLoginErrorMessage;
      }

    }//__GetUserLinkProfil


    //***********************************************************************************************
    //
    // -Function Name: __GetUserLinkProfil
    //
    // -Function Use:  Get an URL  to the Profil of the logged in User
    //                  depends on gsSetFormId or gsSetUrl (gsSetFormId>0 gsSetUrl=="")   
    //
    // -Parameters:    _aFormId Wich Form the User was Created
    //
    //***********************************************************************************************
    public string __GetUserLinkProfil(int _aFormId){

      // Clears gsSetUrl so the base URL comes from the form's FormularUrl setting.
      gsSetFormId                            = _aFormId;
      gsSetUrl                               = "";
      return __GetUserLinkProfil();
      
    }//__GetUserLinkProfil
    //***********************************************************************************************
    //
    // -Function Name: __GetUserLinkProfil
    //
    // -Function Use:  Get an URL  to the Profil of the logged in User
    //                  depends on gsSetFormId or gsSetUrl (gsSetFormId>0 gsSetUrl=="")   
    //
    // -Parameters:    _aSetFormId Wich Form the User was Created, _aSetUrl the URL of the Site with WDM Inside
    //
    //***********************************************************************************************
    public string __GetUserLinkProfil(int _aSetFormId, string _aSetUrl){

      // A non-empty URL here takes priority over the form's stored URL when the link is built.
      gsSetFormId                            = _aSetFormId;
      gsSetUrl                               = _aSetUrl;
      return __GetUserLinkProfil();
      
    }//__GetUserLinkProfil

    #endregion func. __GetUserLinkProfil
    #endregion Public Function
    #region Read Public Properties
    //Individual
    public int    _UserId{
      get{
        return gsUserId;
      }
    }    
    /// <summary>
    /// Not filled by login; callers set and read it themselves.
    /// </summary>
    public string _UserLanguage{
      get{
        return gsUserLanguage;
      }
      set{
        gsUserLanguage                       = value;
      }
    }
    public int    _UserLanguageId{
      get{
        return gsUserLanguageId;
      }
      set{
        gsUserLanguageId                      = value;
      }
    }   
    public string _UserSalutation{
      get{        
        return gsUserSalutation;
      }
    }    
    public string _UserFirstName{
      get{        
        return gsUserFirstName;
      }
    }    
    public string _UserLastName{
      get{        
        return gsUserLastName;
      }
    }    
    public string _UserName{
      get{        
        return gsUserName;
      }
    }    
    public string _UserEmail{
      get{        
        return gsUserEmail;
      }
    }    
    public int _UserContactTypeId{
      get{        
        return gsUserContactTypeId;
      }
    }    
    public int _UserSalutationId{
      get{        
        return gsUserSalutationId;
      }
    }    
    public int _UserSalutationLongId{
      get{        
        return gsUserSalutationLongId;
      }
    }    
    public int _UserTitleId{
      get{        
        return gsUserTitleId;
      }
    }    
    public string _UserMiddleName{
      get{        
        return gsUserMiddleName;
      }
    }    
    public string _UserAdress1{
      get{        
        return gsUserAdress1;
      }
    }    
    public string _UserPostbox{
      get{        
        return gsUserPostbox;
      }
    }    
    public string _UserPostalCode{
      get{        
        return gsUserPostalCode;
      }
    }    
    public string _UserCity{
      get{        
        return gsUserCity;
      }
    }    
    public string _UserRegion{
      get{        
        return gsUserRegion;
      }
    }    
    public int _UserRegionId{
      get{        
        return gsUserRegionId;
      }
    }    
    public string _UserDistrict{
      get{        
        return gsUserDistrict;
      }
    }    
    public int _UserDistrictId{
      get{        
        return gsUserDistrictId;
      }
    }    
    public int _UserCountryCode{
      get{        
        return gsUserCountryCode;
      }
    }    
    public string _UserDateOfBirth{
      get{        
        return gsUserDateOfBirth;
      }
    }    
    public int _UserSexId{
      get{        
        return gsUserSexId;
      }
    }    
    public string _UserCode{
      get{        
        return gsUserCode;
      }
    }    
    public string _UserPhone{
      get{        
        return gsUserPhone;
      }
    }    
    public System.DateTime _UserDateSubscriber{
      get{        
        return gsUserDateSubscriber;
      }
    }    
    public System.DateTime _UserDateLastLogin{
      get{        
        return gsUserDateLastLogin;
      }
    }
    public int    _UserCategoryId{
      get{
        return gsUserCategoryId;
      }
    }
    public int _UserCategoryTopicId
    {
        get
        {
            return gsUserCategoryTopicId;
        }
    }
    public string _UserCategoryIds
    {
        get
        {
            return gsUserCategoryIds;
        }
    }
    public string _UserCategoryTopicIds
    {
        get
        {
            return gsUserCategoryTopicIds;
        }
    }
    /// <summary>
    /// Runs a database query on every read, passing the user id; the result has the
    /// "#topic||right#" form.
    /// </summary>
    public string _CatTopicsRights
    {
        get
        {
            return retrieveExtendedCategoriesTopicsRights(gsUserId);
        }
    }

    private List<string> _UserCategoryTopicIdList{
      get{
        return gsUserCategoryTopicIdList;
      }

    }
    public int    _CompanyId{
      get{
        return gsCompanyId;
      }
    }    
    public string _CompanyName{
      get{
        return gsCompanyName;
      }
    }   
    //Function
    public string _LoginUserName{        
      set{          
        gsLoginUserName                      = value;
      }
    }    
    public string _LoginUserPassword{        
      set{          
        gsLoginUserPassword                  = value;
      }
    }
    public bool   _BypassPassword{        
      set{          
        gsBypassPassword                     = value;
      }
    }    
    public string _LoginUserEmail{        
      set{          
        gsLoginUserEmail                     = value;
      }
    }
    public string _LoginUserHostAddress{
      get{
        return gsLoginUserHostAddress;
      }
      set{
        gsLoginUserHostAddress               = value;
      }
    }
    public string _LoginUrl{
      get{
        return gsLoginUrl;
      }
      set{
        gsLoginUrl                           = value;
      }
    }          
    /// <summary>
    /// The getter reports the login result; the setter can only log out, and an assignment of true
    /// is ignored.
    /// </summary>
    public bool   _Login{               //Login after call is false
      get{                              //Login after call is boolean value
        return gsLogin ;
      }
      set{
        if(!value)                      //If value false set Login false - NOT FORCING true
          gsLogin                            = value;
      }    
    } 
    /// <summary>
    /// Reads the same field that _LoginUserSetCategoryId writes.
    /// </summary>
    public int    _LoginUserGetCategoryId{
      get{
        return gsLoginUserSetCategoryId;
      }
    }
    public int    _LoginUserSetCategoryId{
      set{
        gsLoginUserSetCategoryId             = value;
      }
    }     
    public bool   _LoginBeforeEnter{
      get{
        return gsLoginBeforeEnter;
      }
      set{
        gsLoginBeforeEnter                   = value;
      }
    }
    /// <summary>
    /// Holds all appended messages since the last login attempt reset it.
    /// </summary>
    public string _LoginErrorMessage{
      get{
        return gsLoginErrorMessage;
      }
    }
    public bool   _LoginError{
      get{
        return gsLoginError;
      }
      set{
        gsLoginError                         = value;      
      }
    }
    public bool   _LoginErrorLog{
      set{
        gsLoginErrorLog                      = value;
      }
    }
    /// <summary>
    /// The construction time, not the moment of login.
    /// </summary>
    public System.DateTime _LoginDateTime{
      get{
        return gsLoginDateTime;
      }
    }
    public string _LoginUrlReferrer{
      get{
        return gsLoginUrlReferrer;
      }
      set{
        gsLoginUrlReferrer                   = value;
      }
    }
    public string _UrlReferrer{
      get{
        return gsUrlReferrer;
      }
      set{
        gsUrlReferrer                        = value;
      }
    }
    public int _LoginCheckCategoryFormId{
      set{
        gsLoginCheckCategoryFormId           = value;
      }
    }
    /// <summary>
    /// Set by CheckLockLogin; when true, __Login has returned false.
    /// </summary>
    public bool _LockLogin{
      get{
        return gsLockLogin;
      }
    }
    public string _LockLoginMessage{
      get{
        return gsLockLoginMessage;
      }
    }    
    //Individual    
    public bool   _RightIsMember{        
      get{          
        return gsRightIsMember;
      }
    }    
    public bool   _RightIsSubscriber{        
      get{          
        return gsRightIsSubscriber;
      }
    }    
    public System.DateTime _AccountDatePaidTo{        
      get{          
        return gsAccountDatePaidTo;
      }
    }    
    public int _AccountPaymentStatus{        
      get{          
        return gsAccountPaymentStatus;
      }
    }    
    //Other
    public int    _SetFormId{
      set{
        gsSetFormId                          = value;
      }
    }
    public string _SetUrl{
      set{
        gsSetUrl                             = value;
      }
    }
    public string _ErrorMessage{
      get{
        return gsErrorMessage;
      }
      set{
        gsErrorMessage                       = value;   
      }
    }
    public bool   _Error{
      get{
        return gsError;
      }
      set{
        gsError                              = value;   
      }
    }    
    public int _ContactId
    {
        get
        {
            return gsContactId;
        }
    }    
    public int _SubScriberStatusId
    {
        get
        {
            return gsSubScriberStatusId;
        }
    }    
    public int _DayToExpiration
    {
        get
        {
            return gsDayToExpiration;
        }
    }
    public int _UserContactStatusId
    {
        get
        {
            return gsUserContactStatusId;
        }
    }
    /// <summary>
    /// The response body from the token service, or "_" if the request failed.
    /// </summary>
    public string TokenForWSAuthentication
    {
        get
        {
            return gsTokenForWSAuthentication;
        }
    }

        #endregion Read Public Properties

        #region Common Function
        //***********************************************************************************************
        //
        // -Function Name: __Log
        //
        // -Function Use:  If Error should be logged into a file
        //
        // -Parameters:     _aFileName, _aLog
        //
        //***********************************************************************************************
    private void __Log(string _aFileName, string _aLog) {

        // Logging errors are caught here and only appended to the login error message, so logging
        // can never fail a login.
        try
        {

            string _mHost                        = "";
            Uri    _mLoginUrl                    = null;
            // The host of the login URL prefixes the log name; a value that new Uri rejects throws
            // and ends in the catch below.
            if(!gsLoginUrl.Equals("")){
            _mLoginUrl                           = new Uri(gsLoginUrl);
            _mHost                               = _mLoginUrl.Host;
            }
            // Every entry repeats the current login fields after the message, with the password
            // masked.
            string _sLog                         = _aLog                                     + Environment.NewLine     +
                                                   "@aLoginUserName:        " + gsLoginUserName        + Environment.NewLine     +
                                                   "@aLoginUserPassword:    " + (string.IsNullOrEmpty(gsLoginUserPassword) ? "" : "***") + Environment.NewLine     +
                                                   "@aLoginUserEmail:       " + gsLoginUserEmail       + Environment.NewLine     +
                                                   "@aTopicId:              " + gsLoginUserSetCategoryId + Environment.NewLine   +
                                                   "@aLoginUserHostAddress: " + gsLoginUserHostAddress + Environment.NewLine   +
                                                   "@aLoginUrl:             " + gsLoginUrl             + Environment.NewLine      ;           

            // When gsLoginUrl is empty the name starts with a bare "."; the out argument
            // overwrites gsErrorMessage on every call.
            CULog.__SaveAsFileIfActivate(_mHost + ".Renmenex.SessionState.CUSessionState." + _aFileName, _sLog, out gsErrorMessage);
        
        }catch(Exception e){
        
          // Appended rather than thrown, so a failed log write stays visible to the caller after
          // the attempt.
          gsLoginErrorMessage                  += "LogError: " + Environment.NewLine + e.Message  ; 
        
        }
    }//__Log
    #endregion Common Function


        /// <summary>
        /// Method to load an XML Access Control List
        /// </summary>
        /// <param name="filepath"></param>
        public void __loadACL(string filepath) {
            // Any load failure becomes a general exception whose text is the fixed message
            // followed directly by the original message; the original exception is not attached.
            try {
                // The old document is replaced before loading, so after a failed load xdoc is not
                // the earlier document.
                xdoc = new XmlDocument();
                xdoc.Load(filepath);
            }
            catch (Exception Ex) {
                throw new Exception("No XML ACL file found!" + Ex.Message);
            }
        }

        /// <summary>
        /// Method to load an XML Access Control List which was built like this:
        /// <CMACL>
        ///     <function name=”right1" categoryid="2"/>
        ///     <function name=”right1" categoryid="3"/>
        ///     <function name=”right1" categoryid="4">
        ///     <function name=”right2" categoryid="2"/>
        ///     <function name=”right2" categoryid="3"/>
        ///     <function name=”right2" categoryid="4">
        /// </CMACL>
        /// The first attribute for an function element is the rights name. The second is for special authentication on topics.
        /// If categoryid=”public” the right will be returned as true. So every one can see the content only check for login access.
        /// If a right isn’t handles in the xml, false will be returned.
        /// Please note: you don’t have to check against the “public”.
        /// !!! Set the acces condition also for admin (if you use this param) !!!
        /// </summary>
        /// <param name="rightName">name of the right</param>
        /// <returns></returns>
        public bool __hasRight(string rightName) {
            // Scans every "function" element in the document and compares names
            // case-insensitively. A match grants the right when its categoryid passes the
            // topic-right check or equals "public". Example: "Right1" against name="right1"
            // categoryid="3" checks "#3#", or "#3||" in extended mode. An element without a name
            // or categoryid attribute throws.
            if (xdoc != null) {
                XmlNodeList functionNodes = xdoc.GetElementsByTagName("function");                

                foreach (XmlNode node in functionNodes) {
                    if (node.Attributes["name"].Value.ToLower() == rightName.ToLower() 
                            && (__CheckUserCategoryTopicRight(node.Attributes["categoryid"].Value) || node.Attributes["categoryid"].Value.ToLower() == "public")
                            ) {
                        return true;
                    }
                }
            }
            return false;
        }

    /// <summary>
    /// Replaces the topic string with the Categories column of the first returned row; when no row
    /// comes back the string keeps its value from login.
    /// </summary>
    void retrieveExtendedCategoryTopicIds() {

        //GetContactCategoriesTopics_Extended
        string _aCategoryTopicsIds = "";
        SqlCommand myCommand = new SqlCommand();
        myCommand.CommandText = "_usdp_HandleLogin_GetContactCategoriesTopics_Extended";
        myCommand.CommandType = CommandType.StoredProcedure;

        myCommand.Connection = Renmenex.SessionState.DBManager.GetConnection();
        // Sends the contact id read by UserStatus, not the user id, so it depends on UserStatus
        // running first.
        myCommand.Parameters.Add("@aUserId", SqlDbType.Int).Value = gsContactId;
        myCommand.Parameters.Add("@aCategoryId", SqlDbType.Int).Value = gsLoginUserSetCategoryId;
        // Added as an ordinary input with an empty value; the result comes from the returned row,
        // not from this parameter.
        myCommand.Parameters.Add("@oCategoriyTopicsIds", SqlDbType.NVarChar).Value = _aCategoryTopicsIds;
        SqlDataReader reader = myCommand.ExecuteReader()
     ;
        try
        {

            // The loop stops after the first row, so later rows are ignored.
            while (reader.Read())
            {
                gsUserCategoryTopicIds = reader["Categories"].ToString();
                break;
            }
        }
        catch (Exception e)
        {
            // Rethrown to the caller; in the login path that is __Login's catch, which fails the
            // login.
            throw e;
        }
        finally
        {
            try
            {
                // Errors while closing the reader are ignored so they do not hide the real
                // outcome.
                reader.Close();
            }
            catch (Exception ex)
            {  }

        }

    }

    /// <summary>
    /// Reads the subscriber status and days to expiration from the first returned row; with no row
    /// both stay -1.
    /// </summary>
    void retrieveExtendedSubScriberStatus()
    {

        SqlCommand myCommand = new SqlCommand();
        myCommand.CommandText = "_usdp_HandleLogin_GetContactCategoriesTopics_SubscribeStatus";
        myCommand.CommandType = CommandType.StoredProcedure;

        myCommand.Connection = Renmenex.SessionState.DBManager.GetConnection();
        // Like the topic retrieval, this uses the contact id that UserStatus set.
        myCommand.Parameters.Add("@iUserId", SqlDbType.Int).Value = gsContactId;
        myCommand.Parameters.Add("@iCategoryTopicId", SqlDbType.Int).Value = gsLoginUserSetCategoryId;
        SqlDataReader reader = myCommand.ExecuteReader()
     ;
        try
        {

            if (reader.Read())
            {
                // A column value that does not parse, such as DBNull giving "", sets the field to
                // 0. For example "30" gives 30.
                Int32.TryParse(reader["SubscribeStatusId"].ToString(), out gsSubScriberStatusId);
                Int32.TryParse(reader["DaysToExpiration"].ToString(), out gsDayToExpiration);
            }
        }
        catch (Exception e)
        {
            throw e;
        }
        finally
        {
            try
            {
                reader.Close();
            }
            catch (Exception ex)
            { }

        }

    }

    /// <summary>
    /// Returns the status of the first matching contact with a status below 9, or -1 when none
    /// matches. It also sets gsContactId as a side effect.
    /// </summary>
    int UserStatus(string userName)
    {
        SqlCommand command = new SqlCommand();
        // A parameterised query run directly, not a stored procedure; only the first row is read.
        command.CommandText = " SELECT contact_id, fk_contactstatus_id from NL_Contact where username =@username AND fk_contactstatus_id < 9 ";
        command.Parameters.Add("@username", SqlDbType.VarChar, 50).Value = userName;

        command.Connection = Renmenex.SessionState.DBManager.GetConnection();
        int _mContactStatus = -1;

        SqlDataReader reader = command.ExecuteReader();
        try
        {
            while (reader.Read())
            {
            // A status that does not parse becomes 0, overwriting the initial -1.
            Int32.TryParse(reader["fk_contactstatus_id"].ToString(), out _mContactStatus);
            Int32.TryParse(reader["contact_id"].ToString(), out gsContactId);
            break;
            }
        }
        catch (Exception e)
        {
            throw e;
        }
        finally
        {
            try
            {
            reader.Close();
            }
            catch (Exception ex)
            { }

        }
        return _mContactStatus;

    }
    /// <summary>
    /// Return all categories-topics with the users access-rights
    /// </summary>
    /// <param name="userId"></param>
    /// <returns></returns>
    public static string retrieveExtendedCategoriesTopicsRights(int userId) {

        // Joins every row into one string. For example rows (10,1), (10,2), (12,1) give
        // "#10||1#10||2#12||1#", and no rows give "".
        SqlCommand command = new SqlCommand();
        command.CommandText = @" 
   
SELECT DISTINCT NL_CONTACT_CATEGORIES_TOPICS_RIGHTS.fk_categories_topics_id, 
       NL_CONTACT_CATEGORIES_TOPICS_RIGHTS.fk_rights_id 
FROM   NL_CONTACT_CATEGORIES_TOPICS_RIGHTS 
       INNER JOIN NL_RIGHTS 
            ON  NL_CONTACT_CATEGORIES_TOPICS_RIGHTS.fk_rights_id = NL_RIGHTS.rights_id 
       INNER JOIN NL_CONTACT_CATEGORIES_TOPICS 
            ON  NL_CONTACT_CATEGORIES_TOPICS_RIGHTS.fk_categories_topics_id =  
                NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id AND NL_CONTACT_CATEGORIES_TOPICS.fk_contact_id = NL_CONTACT_CATEGORIES_TOPICS_RIGHTS.fk_contact_id 
WHERE  (NL_CONTACT_CATEGORIES_TOPICS.fk_contact_id = @fk_contact_id) 
       AND (NL_RIGHTS.status = 1) 
       AND (NL_CONTACT_CATEGORIES_TOPICS.checked = 1) 
ORDER BY 
       NL_CONTACT_CATEGORIES_TOPICS_RIGHTS.fk_categories_topics_id, 
       NL_CONTACT_CATEGORIES_TOPICS_RIGHTS.fk_rights_id";
        // The id is sent as a VarChar parameter, so the number is passed as text.
        command.Parameters.Add("@fk_contact_id", SqlDbType.VarChar, 50).Value = userId;

        command.Connection = Renmenex.SessionState.DBManager.GetConnection();
        string categoryTopicsRight = "";

        try {
            using (SqlDataReader reader = command.ExecuteReader()) {
                while (reader.Read()) { 
                    // Each row adds "#topic||right", which is the form the extended topic check
                    // searches for with "#topic||".
                    categoryTopicsRight += String.Format("#{0}||{1}", reader["fk_categories_topics_id"].ToString(), reader["fk_rights_id"].ToString());
                }
                // The closing '#' is added only when rows exist, so an empty result stays "".
                if(!String.IsNullOrEmpty(categoryTopicsRight))
                    categoryTopicsRight += "#";
            }
        }
        catch (Exception e) {
            throw e;
        }
        // Exceptions from the query are rethrown instead of returning a partial string.
        return categoryTopicsRight;
    }

    /// <summary>
    /// Returns the topic ids the contact has checked, as text; nothing in the login path calls it.
    /// </summary>
    public static List<string> retrieveExtendedCategoriesTopics(int userId) {
        List<string> categoryTopics = new List<string>();
        SqlCommand command = new SqlCommand();
        command.CommandText = @" SELECT NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id
                                    FROM NL_CONTACT_CATEGORIES_TOPICS 
                                    WHERE NL_CONTACT_CATEGORIES_TOPICS.fk_contact_id = @fk_contact_id AND checked=1";
        command.Parameters.AddWithValue("@fk_contact_id", userId);

        command.Connection = Renmenex.SessionState.DBManager.GetConnection();
        // The reader is closed in finally, and any close error is swallowed.
        SqlDataReader reader = command.ExecuteReader();
        try {



            while (reader.Read()) {
                categoryTopics.Add(reader["fk_categories_topics_id"].ToString());
            }
        }
        catch (Exception e) {
            throw e;
        }
        finally {
            try {
                reader.Close();
            }
            catch (Exception ex) { }

        }
        return categoryTopics;

    }



    /// <summary>
    /// Get token for webservice request
    /// </summary>
    private void HandleTokenIssueingFromWS(int userID)
    {
        // Asks the token service for this user's token and keeps the response body as the token.
        // Any failure is swallowed, leaving the previous token, which is "_" on a new instance.
        try
        {
            // The URL is the configured root, "/token/GetUserToken/", the shared secret and a
            // trailing "/", followed by the user id.
            string webservice = System.Configuration.ConfigurationManager.AppSettings[WebServiceDocumentManagerRoot] + "/token/GetUserToken/" + TokenGeneratorToken + "/";

            if (!string.IsNullOrEmpty(webservice))
            {

                // The user id is the last path segment of the GET request.
                HttpWebRequest request = WebRequest.Create(webservice + userID) as HttpWebRequest;
                using (HttpWebResponse response = request.GetResponse() as HttpWebResponse)
                    using (StreamReader reader = new StreamReader(response.GetResponseStream()))
                        gsTokenForWSAuthentication = reader.ReadToEnd();

            }
        }
        catch (Exception)
        {
        }
    }
    /// <summary>
    /// Asks the token service to delete the current user's token; the response is disposed unread
    /// and every error is ignored.
    /// </summary>
    public void DeleteToken() {
        try {
            string webservice = System.Configuration.ConfigurationManager.AppSettings[WebServiceDocumentManagerRoot] + "/token/Delete/" + TokenGeneratorToken + "/";

            if (!string.IsNullOrEmpty(webservice)) {

                // Uses the same URL pattern as the request, with "/token/Delete/" in place of the
                // token path.
                HttpWebRequest request = WebRequest.Create(webservice + _UserId.ToString()) as HttpWebRequest;
                using (HttpWebResponse response = request.GetResponse() as HttpWebResponse) { }

            }
        }
        catch { }
    }

    /// <summary>
    /// Splits the "#topic||right#" string into "topic||right" entries, dropping empty pieces, and
    /// passes them to the overload below.
    /// </summary>
    public static string GetUserRightIds(int userID, List<string> objCatTopic) {

        string[] UserCatTopicRights = retrieveExtendedCategoriesTopicsRights(userID).Split(new char[] { '#' }, StringSplitOptions.RemoveEmptyEntries);


        return GetUserRightIds(UserCatTopicRights, objCatTopic);
    }

    /// <summary>
    /// Collects the distinct right ids of the entries whose topic is in the list, in first-seen
    /// order. Example: entries "10||1", "10||2", "12||1" with topics ["10","12"] give "1,2". Each
    /// entry must hold both parts around "||", otherwise data[1] is out of range.
    /// </summary>
    public static string GetUserRightIds(string[] UserCatTopicRights, List<string> objCatTopic) {
        List<string> userRightIds = new List<string>();

        for (int i = 0; i < UserCatTopicRights.Length; i++) {
            string[] data = UserCatTopicRights[i].Split(new string[] { "||" }, StringSplitOptions.RemoveEmptyEntries);
            if (objCatTopic.Contains(data[0])) {
                if (!userRightIds.Contains(data[1]))
                {
                    userRightIds.Add(data[1]);
                }
            }

        }

        // Returns "" when nothing matches.
        return String.Join(",", userRightIds.ToArray());
    }

    /// <summary>
    /// Returns null outside a request or without a session, and also when the key is missing or
    /// holds another type, because of the 'as' cast.
    /// </summary>
    public static CUSessionState CurrentSessionState
    {
        get
        {
            if (HttpContext.Current == null || HttpContext.Current.Session == null)
            {
                return null;
            }
            else
                return HttpContext.Current.Session[CUSessionState.SessionStateIdentification] as CUSessionState;
        }
        private set
        {
            if (HttpContext.Current != null && HttpContext.Current.Session != null)
            {
                HttpContext.Current.Session[CUSessionState.SessionStateIdentification] = value;
            }
        }
    }



    /// <summary>
    /// the Join possibility is uses for an extention of the area rights with js or wdmtemplates
    /// </summary>
    /// <param name="dimensionId">area categoryId !no- the areas you get from database!</param>
    /// <param name="categoriesTopics">the right/categoryTopic data - "#dimensionid.0.(0.)1.2||categoryTopicId||categoryTopicId||rightId"</param>
    public void __JoinArea(int dimensionId, string categoriesTopics) {
        //only if the dimension is NOT already in use
        if (_secureDimension == null)
            _secureDimension = new Dictionary<int, string>();
        // A dimension already joined is ignored, so joining twice does not append its topics
        // twice.
        if (!_secureDimension.ContainsKey(dimensionId)) {
            //if there are no given right/conent areas for the dimension you get them
            if (String.IsNullOrEmpty(categoriesTopics)) {
                // The procedure receives the user id and the dimension id and returns the topic
                // text through a 200-character output parameter.
                SqlParameter[] myArrayParameter = {
                 new SqlParameter(){ParameterName="@aUserId", SqlDbType=SqlDbType.Int, Value=gsUserId},
                 new SqlParameter(){ParameterName="@aCategoryId", SqlDbType=SqlDbType.Int, Value =dimensionId},
                 new SqlParameter(){ParameterName="@oCategoriyTopicsIds", SqlDbType=SqlDbType.NVarChar, Size=200, Value="",Direction=ParameterDirection.Output}
                                       };

                SqlCommand myCommand = new SqlCommand("_usdp_HandleLogin_GetContactCategoriesTopics",DBManager.GetConnection()) { CommandType = CommandType.StoredProcedure };
                myCommand.Parameters.AddRange(myArrayParameter);
                myCommand.ExecuteNonQuery();
                // A DBNull output turns into "", so nothing is appended.
                categoriesTopics = myArrayParameter[2].Value.ToString();

                // Only fetched text is appended; text passed in by the caller is recorded below
                // but never added to the topic string.
                gsUserCategoryTopicIds += categoriesTopics;
            }
            // Recorded even when empty, so the dimension counts as joined and __LeaveArea can
            // later remove it.
            _secureDimension.Add(dimensionId, categoriesTopics);
        }
    }

    /// <summary>
    /// the Leave possibility is uses for an extention of the area rights with js or wdmtemplates 
    /// </summary>
    /// <param name="dimensionId">area categoryId </param>
    public void __LeaveArea(int dimensionId) {
        // Replace removes every occurrence of the recorded text, including an identical segment
        // that came from login or another dimension. Example: recorded "#7||2" is removed from
        // "#5||1#7||2#7||2".
        if (_secureDimension != null && _secureDimension.ContainsKey(dimensionId)) {
            string categoriesTopicsIDs = _secureDimension[dimensionId];
            if (!String.IsNullOrEmpty(categoriesTopicsIDs))
                gsUserCategoryTopicIds = gsUserCategoryTopicIds.Replace(categoriesTopicsIDs, "");
            _secureDimension.Remove(dimensionId);
        }
    }

    /// <summary>
    /// Records this login attempt for the form and reads back whether further logins are locked.
    /// </summary>
    public bool CheckLockLogin()
    {
        try
        {
            // The success flag is the current gsLogin, so the procedure sees the outcome decided
            // before this call.
            SqlParameter[] myArrayParameter = {
                 new SqlParameter(){ParameterName="@Email", SqlDbType=SqlDbType.NVarChar, Value=gsLoginUserEmail},
                 new SqlParameter(){ParameterName="@UserName", SqlDbType=SqlDbType.NVarChar, Value =gsLoginUserName},
                 new SqlParameter(){ParameterName="@FormId", SqlDbType=SqlDbType.Int, Value=gsLoginCheckCategoryFormId},
                 new SqlParameter(){ParameterName="@LoginSuccessful", SqlDbType=SqlDbType.Bit, Value = gsLogin},
                 new SqlParameter(){ParameterName="@IsLockForm", SqlDbType=SqlDbType.Bit, Direction=ParameterDirection.Output}
                                       };

            SqlCommand myCommand = new SqlCommand("NL_Save_Contact_LoginForm", DBManager.GetConnection()) { CommandType = CommandType.StoredProcedure };

            myCommand.Parameters.AddRange(myArrayParameter);
            myCommand.ExecuteNonQuery();
            // A null output value makes this cast throw, which leads to the catch below.
            gsLockLogin = (bool)myArrayParameter[4].Value;
            // The lock message comes from the form's BlockingUnsuccessfullyLoginMessage column and
            // is read only when the login is locked.
            gsLockLoginMessage = gsLockLogin ? GetSettingByKey(gsLoginCheckCategoryFormId, "BlockingUnsuccessfullyLoginMessage") : string.Empty;
             return gsLockLogin;
        }
        catch (Exception ex)
        {
            // On any error the lock is cleared, so __Login does not block; the method then returns
            // true.
            gsLockLogin = false;

        }
        return true;

    }

    /// <summary>
    /// Reads the whole NL_FORM row over its own connection, built from the DSN app setting rather
    /// than DBManager; the using blocks dispose it.
    /// </summary>
    public DataSet ReadSettings(int formId)
    {
        SqlParameter[] parameters = 
     {
         new SqlParameter
             {
                 ParameterName = "@FormId", 
                 SqlDbType = SqlDbType.Int, 
                 Value=formId
             }
     };

        DataSet ds = new DataSet();
        // A separator is appended to the DSN value before it is used as the connection string.
        string strConnection = ConfigurationManager.AppSettings["DSN"] + "; ";
        using (SqlConnection connection = new SqlConnection(strConnection))
        {
            using (SqlCommand command = new SqlCommand("SELECT * FROM NL_FORM WHERE(form_id = @FormId)", connection))
            {
                command.Parameters.AddRange(parameters);

                using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                {
                    adapter.Fill(ds);
                }

                command.Parameters.Clear();
            }
        }

        return ds;
    }

    /// <summary>
    /// Returns the named column of the form's row, or "" when the key is not in the list below or
    /// no row exists.
    /// </summary>
    public string GetSettingByKey(int formId , string key)
    {
        string retVal = "";
        DataSet ds = ReadSettings(formId);


        string[] expectedColumns = {"form_id","formName","formText","status","password",
                                    "passwordCreate","passwordGenerate","passwordLength",
                                    "optIn","optOut","enabled","ActiveHashValue","LimitNumberEmailSend",
                                    "MaxNumberUnsuccessfullyLogin","BlockingUnsuccessfullyLoginMessage","DifferentPasswordInForm"};
        bool keyFound = false;
        for (int i = 0; i < expectedColumns.Length; i++ )
        {
            // The key is matched case-insensitively against the allowed names. For example
            // "blockingunsuccessfullyloginmessage" is accepted and "formUrl" gives "".
            if (expectedColumns[i].ToLower() == key.ToLower())
            {
                keyFound = true;
                break;
            }
        }

        if (keyFound && ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
        {
            // Only the first row is read, and a DBNull value turns into "".
            retVal = ds.Tables[0].Rows[0][key].ToString();
        }



       return retVal ;
    }

    }//class CUSessionState

}//namespace Renmenex.SessionState
