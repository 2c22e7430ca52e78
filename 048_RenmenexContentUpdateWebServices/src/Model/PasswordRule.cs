/*
 * Holds one password policy row read by column name, plus per-user state such as failed attempts
 * and days until expiry, and derives the login and expiry decisions from them.
 */
namespace Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Model
{
    using System;
    using System.Web;

    public class PasswordRule
    {
        public int Id { get; set; }
        public int FormId { get; set; }
        public int Length { get; set; }
        public int MaxLength { get; set; }
        public int HistoryCheck { get; set; }
        public int ExpireDays { get; set; }
        public bool Char { get; set; }
        public bool Number { get; set; }
        public bool SpecialChar { get; set; }
        public bool UpperLowerCase { get; set; }
        public string Message { get; set; }
        public string LockMessage { get; set; }
        public string HistoryPasswords { get; set; }
        public int FailedAllow { get; set; }
        public int FailedCount { get; set; }
        public DateTime LastChange { get; set; }
        public int PasswordExpiredInDays { get; set; }
        public string ExpireMessage { get; set; }
        public int PasswordAboutToExpired { get; set; }

        public bool IsAllowLogin()
        {
            // For example, FailedAllow 3 permits counts 0 to 2; with FailedAllow 0, login is never
            // allowed.
            return FailedCount < FailedAllow;
        }

        public bool IsAboutToExpired()
        {
            // Also true once PasswordExpiredInDays is zero or negative. For example, 2 days left
            // against a threshold of 7 gives true.
            return PasswordExpiredInDays <= PasswordAboutToExpired;
        }

        public bool IsPasswordExpired()
        {
            // Only policies with ExpireDays above 0 can expire; for those, 0 or fewer remaining
            // days means expired. For example, ExpireDays 90 with -1 days remaining gives true.
            return ExpireDays > 0 && !(PasswordExpiredInDays > 0);
        }
    }
}
