using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.Shop;
using System.Web;

namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    static class Helper
    {
        public const string IdentifierForTemporaryOrderInSession = "IdentifierForTemporaryOrderInSession";

        /// <summary>
        /// parses the string and returns an int or null. does not (!) throw exception.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static int? ParseNullableInt(string value)
        {
            return Renmenex.Shop.Helper.ParseNullableInt(value);
        }

        /// <summary>
        /// checks the given login parameters and gets the corresponding contact id
        /// </summary>
        /// <param name="email"></param>
        /// <param name="password"></param>
        /// <returns>the id or one of this errorcodes:
        /// -1  parameter email or password was empty
        /// -3  the given email username does not exist
        /// -4  email and password were not a matching pair
        /// </returns>
        public static int VerifyLogin(string email, string password)
        {
            if (string.IsNullOrEmpty(email) || string.IsNullOrEmpty(password))
            {
                DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.Helper.VerifyLogin()", "Helper.cs", "login verfication for web service calls", "parameter email or password was empty");
                return -1;
            }
            int contactID = Renmenex.Contact.Contact.GetContactIDEmail(email);
            if (contactID > 0)
            {//contact was found
                if (Renmenex.Contact.Contact.CheckLoginEMail(email, password))
                {//email and password match
                    return contactID;//user ok
                }
                else
                {
                    DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.Helper.VerifyLogin()", "Helper.cs", "login verfication for web service calls", string.Format("email and password do not match! email:{0}", email));
                    return -4;
                }
            }
            else
            {
                DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.Helper.VerifyLogin()", "Helper.cs", "login verficcation for web service calls", string.Format("could not find a user with the given email: {0}", email));
                return -3;
            }
        }

        /// <summary>
        /// the currently processed order which is not yet saved to the database. an instance of SaveOrderDTO.
        /// uses the session as the store
        /// </summary>
        public static SaveOrderDTO TemporarySaveOrderDtoInSession
        {
            get
            {
                return HttpContext.Current.Session[IdentifierForTemporaryOrderInSession] as SaveOrderDTO;
            }
            set
            {
                HttpContext.Current.Session[IdentifierForTemporaryOrderInSession] = value;
            }
        }
    }
}
