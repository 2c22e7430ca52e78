/*
 * Holds a login account's ids and names, and derives a display name the same way ContactDto does.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContactLoginDto
    {
        public int ContactId { get; set; }
        public int ContactLoginId { get; set; }
        public string Username { get; set; }
        public string Firstname { get; set; }
        public string Lastname { get; set; }
        public string Shortname { get; set; }
        public string Fullname
        {
            get
            {
                // Either name with text wins, so a blank first name and last name "Y" give " Y",
                // trimmed to "Y"; with both blank, Username is trimmed and must not be null.
                if (!string.IsNullOrWhiteSpace(this.Firstname) || !string.IsNullOrWhiteSpace(this.Lastname))
                    return string.Format("{0} {1}", this.Firstname, this.Lastname).Trim();
                else
                    return this.Username.Trim();
            }
        }
    }
}
