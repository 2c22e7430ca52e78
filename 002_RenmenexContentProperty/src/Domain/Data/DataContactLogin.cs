/*
 * Holds one row of the CONT_Data_ContactLogin table as a plain property bag. The Table and Column
 * attributes tie the class and each property to fixed database names, and Key marks Id as the
 * primary key. Because the names are written out in the attributes, renaming a C# property does
 * not change the column it binds to. The class has no behavior of its own, so any rules about
 * these values live outside it.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("CONT_Data_ContactLogin")]
    public class DataContactLogin
    {
        [Key]
        [Column("CONT_Data_ContactLogin_id")]
        public int Id { get; set; }
        /// <summary>
        /// This is a non-nullable int, so a row must carry a value here and a new, unset instance
        /// holds 0.
        /// </summary>
        [Column("fk_CONT_Data_Contact_id")]
        public int fk_CONT_Data_Contact_id { get; set; }
        [Column("fk_FORM_Base_FormDefinition_id")]
        public int? fk_FORM_Base_FormDefinition_id { get; set; }
        [Column("fk_CONT_Code_ActiveState_id")]
        public int? fk_CONT_Code_ActiveState_id { get; set; }
        [Column("fk_CONT_Code_ContactLoginState_id")]
        public int fk_CONT_Code_ContactLoginState_id { get; set; }
        /// <summary>
        /// This is nullable, so null (no count stored) stays distinct from 0 failed attempts.
        /// </summary>
        [Column("LoginFailed_Count")]
        public int? LoginFailed_Count { get; set; }
        [Column("LoginFailed_LastDate")]
        public DateTime? LoginFailed_LastDate { get; set; }
        [Column("LoginSuccess_LastDate")]
        public DateTime? LoginSuccess_LastDate { get; set; }
        [Column("Username")]
        public string Username { get; set; }
        [Column("Email_Alternative")]
        public string Email_Alternative { get; set; }
        [Column("Password")]
        public string Password { get; set; }
        [Column("Password_Alternative")]
        public string Password_Alternative { get; set; }
        [Column("Hash")]
        public string Hash { get; set; }
        [Column("Date_Expire")]
        public DateTime? Date_Expire { get; set; }
        [Column("Hide")]
        public bool? Hide { get; set; }
        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }
        [Column("Date_Modified")]
        public DateTime? Date_Modified { get; set; }
        [Column("Date_PasswordChange")]
        public DateTime? Date_PasswordChange { get; set; }
    }
}
