/*
 * Serializable pair of a contact's numeric id and code string.
 */
using Renmenex.Shop;
using System;

namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    [Serializable]
    public class LoginDTO
    {
        public int ContactId { get; set; }

        public string ContactCode { get; set; }
    }
}
