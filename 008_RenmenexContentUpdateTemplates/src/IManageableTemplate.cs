/*
 * Declares the contract for a template stored in a manageable SQL table: its identity, descriptive
 * fields, update and insert statement text, and save and hide operations.
 */
using System.Data.SqlClient;

namespace Renmenex.ContentUpdate.Templates
{
    /// <summary>
    /// SQL template for manageable tables
    /// </summary>
    public interface IManageableTemplate
    {
        int? Id { get; set; }
        string Name { get; set; }
        string Notes { get; set; }
        bool Hidden { get; set; }
        string SqlUpdate { get;set; }
        string SqlInsert { get;set; }

        

        void Save();

        void Hide();

 
    }



}
