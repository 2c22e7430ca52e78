/*
 * Pairs a domain name with its group and user lists, both of which stay null until assigned.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class AdSyncDto
    {
        public string DomainName { get; set; }
        public List<AdGroupDto> Groups { get; set; }
        public List<AdUserDto> Users { get; set; }
    }
}
