/*
 * Declares one topic-category entry of a contact log: two integer ids, plus a nullable category
 * topic id and a nullable language.
 */
namespace Renmenex.Contact
{
	#region using
    using System;
    #endregion

    public interface ITopicCategoryForContactLogData
    {
        int CubLogNlContactCategoriesId { get; set; }
        int CubLogNlContactId { get; set; }
        Nullable<int> categoryTopicId { get; set; }
        Nullable<int> language { get; set; }
    }
}
