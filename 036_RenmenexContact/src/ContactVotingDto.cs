/*
 * Holds one contact's name, e-mail, vote text and optional time of last update.
 */
using System;

namespace Renmenex.Contact
{
	public class ContactVotingDto
	{
		public int ContactId { get; set; } 
		public string Firstname { get; set; } 
		public string Lastname { get; set; }
		public string Email { get; set; }
		public string Vote { get; set; }
		public DateTime? LastUpdate { get; set; }
	}
}
