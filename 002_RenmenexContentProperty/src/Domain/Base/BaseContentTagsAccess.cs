using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using Renmenex.ContentProperty.Domain.Attribute;

namespace Renmenex.ContentProperty.Domain.Base
{ 
	/// <summary>
	/// Base ContentTags Access
	/// </summary>
	[Table("UNDA_Base_ContentTags_Access")]
	public class BaseContentTagsAccess
	{
		/// <summary>
		/// AccessID
		/// </summary>
		[Key]
		[AutoIncrement]
		[Column("UNDA_Base_ContentTags_Access_id")]
		public int UNDA_Base_ContentTags_Access_id { get; set; }
		/// <summary>
		/// ClientID
		/// </summary>
		[Column("fk_CORE_Base_Client_id")]
		public int fk_CORE_Base_Client_id { get; set; }
		/// <summary>
		/// Tag this access entry applies to; several access rows may point at the same tag.
		/// </summary>
		[Column("fk_UNDA_Base_ContentTags_id")]
		public int fk_UNDA_Base_ContentTags_id { get; set; }
		/// <summary>
		/// Login group granted access; nullable, so an entry may target a single login instead of a
		/// group.
		/// </summary>
		[Column("fk_CONT_Base_ContactLogin_Group_id")]
		public int? fk_CONT_Base_ContactLogin_Group_id { get; set; }
		/// <summary>
		/// Single login granted access; nullable, filled when the entry is not for a group.
		/// </summary>
		[Column("fk_CONT_Data_ContactLogin_Id")]
		public int? fk_CONT_Data_ContactLogin_Id { get; set; }
		/// <summary>
		/// Mentioned user is owner?
		/// </summary>
		[Column("isOwner")]
		public bool? isOwner { get; set; }
		/// <summary>
		/// Hide record?
		/// </summary>
		[Column("Hide")]
		public bool? Hide { get; set; }
		/// <summary>
		/// Creation Date
		/// </summary>
		[Column("Date_Created")]
		public DateTime? Date_Created { get; set; }
		/// <summary>
		/// Creation UserID
		/// </summary>
		[Column("UserID_Created")]
		public int? UserID_Created { get; set; }
		/// <summary>
		/// Modification Date
		/// </summary>
		[Column("Date_Modified")]
		public DateTime? Date_Modified { get; set; }
		/// <summary>
		/// Modification UserID
		/// </summary>
		[Column("UserID_Modified")]
		public int? UserID_Modified { get; set; }
	}
}
