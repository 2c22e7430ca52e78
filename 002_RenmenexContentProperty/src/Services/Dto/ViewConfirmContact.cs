/*
 * One contact's state for an object: whether and when it was viewed, and whether and when it was
 * confirmed, each date nullable beside its flag.
 */
using System;

namespace Renmenex.ContentProperty.Services.Dto
{
    public class ViewConfirmContact
    {
        public int ContactId { get; set; }
        public string ContactName { get; set; }
        public int ClientId { get; set; }
        public int ObjId { get; set; }

        public bool IsView { get; set; }
        public DateTime? DateView { get; set; }

        public bool IsConfirm { get; set; }
        public DateTime? DateConfirm { get; set; }
    }
}
