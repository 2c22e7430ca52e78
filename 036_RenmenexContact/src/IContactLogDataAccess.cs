/*
 * Declares storage operations for topic-category entries of a contact log: load by log id, save
 * one entry, save to a contact id, and delete by log id.
 */
using System.Collections.Generic;

namespace Renmenex.Contact
{
	public interface IContactLogDataAccess
    {
        List<ITopicCategoryForContactLogData> LoadAllTopicCategories(int contactLogId);
        bool SaveToRealContact(int contactLogId, int contactId);
        bool DeleteByContactLogId(int id);
        bool SaveToContactLog(ITopicCategoryForContactLogData dataItem);
    }
}
