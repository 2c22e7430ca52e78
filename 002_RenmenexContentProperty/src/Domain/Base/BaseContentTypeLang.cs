using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using Renmenex.ContentProperty.Domain.Attribute;

namespace Renmenex.ContentProperty.Domain.Base
{ 
	/// <summary>
	/// Base ContentType Lang
	/// </summary>
	[Table("UNDA_Base_ContentType_Lang")]
	public class BaseContentTypeLang
	{
		/// <summary>
		/// LangID
		/// </summary>
		[Key]
		[AutoIncrement]
		[Column("UNDA_Base_ContentType_Lang_id")]
		public int UNDA_Base_ContentType_Lang_id { get; set; }
		/// <summary>
		/// Content type this text belongs to; one row per type and language.
		/// </summary>
		[Column("fk_UNDA_Base_ContentType_id")]
		public int fk_UNDA_Base_ContentType_id { get; set; }
		/// <summary>
		/// Language of the Type text below.
		/// </summary>
		[Column("fk_CORE_Code_Language_id")]
		public int fk_CORE_Code_Language_id { get; set; }
		/// <summary>
		/// Type text
		/// </summary>
		[Column("Type")]
		public string Type { get; set; }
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
