using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using Renmenex.ContentProperty.Domain.Attribute;

namespace Renmenex.ContentProperty.Domain.Base
{ 
	/// <summary>
	/// Base Content Themes
	/// </summary>
	[Table("UNDA_Base_ContentThemes")]
	public class BaseContentThemes
	{
		/// <summary>
		/// ContentThemesID
		/// </summary>
		[Key]
		[AutoIncrement]
		[Column("UNDA_Base_ContentThemes_id")]
		public int UNDA_Base_ContentThemes_id { get; set; }
		/// <summary>
		/// ClientID
		/// </summary>
		[Column("fk_CORE_Base_Client_id")]
		public int fk_CORE_Base_Client_id { get; set; }
		/// <summary>
		/// Web object the theme belongs to, alongside the client.
		/// </summary>
		[Column("fk_UNDA_Data_Obj_id_Web")]
		public int fk_UNDA_Data_Obj_id_Web { get; set; }
		/// <summary>
		/// Is active?
		/// </summary>
		[Column("Active")]
		public bool? Active { get; set; }
		/// <summary>
		/// Is public?
		/// </summary>
		[Column("isPublic")]
		public bool? isPublic { get; set; }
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
