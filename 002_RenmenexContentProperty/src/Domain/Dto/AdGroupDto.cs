/*
 * Carries one directory group's attributes under attribute-style property names, together with the
 * names of the groups it is a member of.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class AdGroupDto
    {
        public string sAMAccountName { get; set; }
        public string distinguishedName { get; set; }
        public string objectCategory { get; set; }
        public string cn { get; set; }
        public string name { get; set; }
        /// <summary>
        /// Stays null until assigned, because no constructor or initializer creates the list.
        /// </summary>
        public List<string> memberOf { get; set; }
    }
}
