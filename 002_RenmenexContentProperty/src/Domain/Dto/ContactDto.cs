/*
 * Holds a contact's personal, address and salutation data, and derives a display name from the
 * first, last and user names.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContactDto
    {
        public int ContactId { get; set; }
        public string Username { get; set; }
        public string Firstname { get; set; }
        public string Lastname { get; set; }
        public string Address { get; set; }
        public string City { get; set; }
        public string Email { get; set; }
        public string Postalcode { get; set; }
        public string Phone { get; set; }
        public int SalutationId { get; set; }
        public string Salutation { get; set; }
        public string Fullname
        {
            get
            {
                // Uses first and last name whenever either has text, so first name "X" with a null
                // last name formats to "X " and Trim returns "X"; otherwise it trims Username,
                // which must not be null.
                if (!string.IsNullOrWhiteSpace(this.Firstname) || !string.IsNullOrWhiteSpace(this.Lastname))
                    return string.Format("{0} {1}", this.Firstname, this.Lastname).Trim();
                else
                    return this.Username.Trim();
            } 
        }
    }
}
