/*
 * Forwards topic-category log operations to an IContactLogDataAccess chosen at construction. The
 * parameterless constructor uses ContactLogDataAccess; the other accepts any implementation and
 * does not check it for null.
 */
namespace Renmenex.Contact
{
   using System;
    using System.Collections.Generic;
	/// <summary>
	/// ContactLog Klasse
	/// Speichert Daten in die Log Tabelle
	/// </summary>
	public class ContactLog
	{
        private IContactLogDataAccess dataAccessBlock = null;

        public ContactLog()
        {
            this.dataAccessBlock = new ContactLogDataAccess();
        }

        public ContactLog(IContactLogDataAccess iDataAccess)
        {
            this.dataAccessBlock = iDataAccess;
        }

        public bool SaveCategoryTopicLanguagesToContactLog(List<ITopicCategoryForContactLogData> itemsToSave)
        {
            if (itemsToSave == null) throw new ArgumentNullException("itemsToSave");

            bool returnValue = true;
            // The &= operator does not short-circuit, so every item is saved even after one fails.
            // The result is true only if all saves return true, and it is true for an empty list.
            // Example: saves returning true, false, true give false after three saves.
            foreach (ITopicCategoryForContactLogData item in itemsToSave)
            {
                returnValue &= this.dataAccessBlock.SaveToContactLog(item);
            }
            return returnValue;
        }

        public List<ITopicCategoryForContactLogData> LoadAllTopicCategories(int contactLogId)
        {
            return this.dataAccessBlock.LoadAllTopicCategories(contactLogId);
        }

        public bool SaveToRealContact(int contactLogId, int contactId)
        {
            return dataAccessBlock.SaveToRealContact(contactLogId, contactId);
        }

        public bool DeleteByContactLogId(int id)
        {
            return this.dataAccessBlock.DeleteByContactLogId(id);
        }
	}
}
