/*
 * Groups the contact, login and login-group option lists, plus group types both as a flat list and
 * as trees.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ExtendDataSourceDto
    {
        public List<DataSourceDto> Contacts { get; set; }
        public List<DataSourceDto> ContactLogins { get; set; }
        public List<DataSourceDto> ContactLoginGroups { get; set; }

        public List<GroupTypeTree> GroupTypeTree{ get; set; }
        public List<GroupTypeDto> GroupTypes { get; set; }
    }
}
