/*
 * Maps one visitor session row to UNDA_Log_Session through Table and Column attributes. It holds
 * the client and web object ids, an optional contact and login, a session key, the client's
 * network and browser details, a location and an access period.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Log
{
    [Table("UNDA_Log_Session")]
    public class LogSession
    {

        [Column("UNDA_Log_Session_id")]
        public int UNDA_Log_Session_id { get; set; }

        /// <summary>
        /// The client and web object ids are non-nullable ints, unlike most foreign keys in the log
        /// entities, so they read 0 rather than null when unset.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }

        /// <summary>
        /// Nullable, so a session row can exist without a contact or a login.
        /// </summary>
        [Column("fk_CONT_Data_Contact_id")]
        public int? fk_CONT_Data_Contact_id { get; set; }

        [Column("fk_CONT_Data_ContactLogin_id")]
        public int? fk_CONT_Data_ContactLogin_id { get; set; }

        [Column("SessionKey")]
        public string SessionKey { get; set; }

        [Column("IPAddress")]
        public string IPAddress { get; set; }

        [Column("UserAgent")]
        public string UserAgent { get; set; }

        [Column("LanguageBrowser")]
        public string LanguageBrowser { get; set; }

        [Column("OS")]
        public string OS { get; set; }

        [Column("Browser")]
        public string Browser { get; set; }

        /// <summary>
        /// Non-nullable like the client id, so it reads false when unset.
        /// </summary>
        [Column("IsMobile")]
        public bool IsMobile { get; set; }

        [Column("Location_Country")]
        public string Location_Country { get; set; }

        [Column("Location_Area")]
        public string Location_Area { get; set; }

        [Column("Location_City")]
        public string Location_City { get; set; }

        [Column("Date_BeginAccess")]
        public DateTime? Date_BeginAccess { get; set; }

        [Column("Date_EndAccess")]
        public DateTime? Date_EndAccess { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }
    }
}
