using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using Renmenex.ContentProperty.Domain.Attribute;

namespace Renmenex.ContentProperty.Domain.Base
{ 
	/// <summary>
	/// Base ContentThemes AccessRights
	/// </summary>
	[Table("UNDA_Base_ContentThemes_AccessRights")]
	public class BaseContentThemesAccessRights
	{
		/// <summary>
		/// AccessRightsID
		/// </summary>
		[Key]
		[AutoIncrement]
		[Column("UNDA_Base_ContentThemes_AccessRights_id")]
		public int UNDA_Base_ContentThemes_AccessRights_id { get; set; }
		/// <summary>
		/// Access entry these rights belong to; one access entry can carry several rights rows, one
		/// per right code.
		/// </summary>
		[Column("fk_UNDA_Base_ContentThemes_Access_id")]
		public int fk_UNDA_Base_ContentThemes_Access_id { get; set; }
		/// <summary>
		/// Right code granted through the linked access entry.
		/// </summary>
		[Column("fk_UNDA_Code_Rights_id")]
		public int fk_UNDA_Code_Rights_id { get; set; }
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
