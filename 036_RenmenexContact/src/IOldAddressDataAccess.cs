/*
 * Declares storage operations for old address records: load all, load deletions, load one by id or
 * by contact-log id, save with a nullable id result, and delete by id.
 */
using System.Collections.Generic;

namespace Renmenex.Contact
{
	public interface IOldAddressDataAccess
    {
        List<IOldAddressData> LoadAll();
        List<IOldAddressData> LoadAllDeletions();
        IOldAddressData LoadById(int id);
        IOldAddressData LoadByContactLogId(int id);
        int? Save(IOldAddressData oldAddressData);
        bool Delete(int id);
    }
}
