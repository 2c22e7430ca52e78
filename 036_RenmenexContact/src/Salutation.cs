/*
 * Lists salutations from NL_SALUTATION through LoadableList, each with singular, plural and
 * free-text forms plus the sex and language it applies to. The three constructors differ in what
 * they give the base: the table alone; the language and show-all switch; or those plus an optional
 * name sort, set before loading.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    //Instanz
    public class Salutation
    {
        #region Constructors

        public Salutation()
        {
        }

        #endregion

        #region Properties

        public int ID { get; set; }
        public string SalutationSingular { get; set; }
        public string SalutationText { get; set; }
        public string SalutationPlural { get; set; }
        public int LanguageID { get; set; }
        public int SexID { get; set; }
        public int Status { get; set; }

        #endregion
    }

    //Collection
    public class Salutations : LoadableList<Salutation>
    {
        #region Constructors

        public Salutations()
            : base("NL_SALUTATION")
        {
        }

        public Salutations(bool showAll, int languageId)
            : base(languageId, showAll, "NL_SALUTATION")
        {
        }

        /// <summary>
        /// ShowAll, LanguageID and Sorting are assigned before the explicit Load call so the query
        /// uses them. With sortByName false, Sorting keeps the base class's value.
        /// </summary>
        public Salutations(bool showAll, int languageId, bool sortByName)
            : base("NL_SALUTATION")
        {
            ShowAll = showAll;
            LanguageID = languageId;
            if (sortByName)
            {
                // Sorts alphabetically on the singular salutation column.
                Sorting = "ORDER BY salutation ASC";
            }
            Load();
        }

        #endregion

        #region Methods

        protected override Salutation ReadReaderToObject(System.Data.SqlClient.SqlDataReader reader)
        {
            Salutation salutation = new Salutation();

            salutation.ID = DBTools.ToInt32(reader["salutation_id"]);
            salutation.SalutationSingular = DBTools.ToString(reader["salutation"]);
            // The plural form comes from the salutationX column, while the singular comes from
            // salutation.
            salutation.SalutationPlural = DBTools.ToString(reader["salutationX"]);
            salutation.SalutationText = DBTools.ToString(reader["salutation_text"]);
            salutation.Status = DBTools.ToInt32(reader["status"]);
            salutation.SexID = DBTools.ToInt32(reader["fk_sex_id"]);
            salutation.LanguageID = DBTools.ToInt32(reader["fk_language_id"]);

            return salutation;
        }

        #endregion
    }
}
