/*
 * OldAddress is itself an OldAddressData, so Save hands this object to the data-access layer and
 * stores the returned id in oldaddress_id, which Delete() later uses. The other loaders return
 * separate objects and leave this instance's fields untouched. Both constructors set the readonly
 * data-access field; the parameterless one uses OldAddressDataAccess.
 */
using System;
using System.Collections.Generic;

namespace Renmenex.Contact
{
    [Serializable()]
    public class OldAddress : OldAddressData
    {
        readonly IOldAddressDataAccess dataAccessBlock = null;

        /// <summary>
        /// Konstruktor
        /// </summary>
        public OldAddress()
        {
            this.dataAccessBlock = new OldAddressDataAccess();
        }

        public OldAddress(IOldAddressDataAccess iDataAccess)
        {
            this.dataAccessBlock = iDataAccess;
        }

        public bool Save()
        {
            Nullable<int> retVal = this.dataAccessBlock.Save(this);
            // A null result leaves oldaddress_id unchanged and reports false.
            if (retVal.HasValue)
            {
                this.oldaddress_id = retVal.Value;
                return true;
            }
            else
                return false;
        }

        public IOldAddressData Load(int oldAddressId)
        {
            return this.dataAccessBlock.LoadById(oldAddressId);
        }

        /// <summary>
        /// Lädt alle Datenzeilen
        /// </summary>
        /// <returns></returns>
        public List<IOldAddressData> LoadAll()
        {
            return this.dataAccessBlock.LoadAll();
        }

        /// <summary>
        /// Load Data Result with join to comp. entry.
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public IOldAddressData LoadByContactLogID(int id)
        {
            return dataAccessBlock.LoadByContactLogId(id);
        }

        /// <summary>
        /// With OldAddressDataAccess, this returns the rows whose fk_CUB_log_NL_Contact_referenced
        /// is null.
        /// </summary>
        public List<IOldAddressData> LoadAllDeletions()
        {
            return dataAccessBlock.LoadAllDeletions();
        }

        /// <summary>
        /// Löscht einen Datensatz
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public bool Delete(int id)
        {
            return this.dataAccessBlock.Delete(id);
        }

        /// <summary>
        /// Löscht das Objekt
        /// </summary>
        /// <returns></returns>
        public bool Delete()
        {
            // Uses the id set by Save or by the caller; an instance that was never saved or
            // assigned still has 0.
            return dataAccessBlock.Delete(oldaddress_id);
        }
    }
}
