/*
 * Holds one directory user's attributes under attribute-style names, plus the groups that user is
 * a member of.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class AdUserDto
    {
        public string sAMAccountName { get; set; }
        public string distinguishedName { get; set; }
        public string objectCategory { get; set; }

        public string email { get; set; }
        public string giveName { get; set; }
        public string sn { get; set; }
        public string mailNickname { get; set; }
        public string name { get; set; }

        /// <summary>
        /// Stays null until assigned, so check it before iterating.
        /// </summary>
        public List<string> memberOf { get; set; }
    }
}
