/*
 * Documents of one type for one contact. Load reads the matching cr_document rows into Document
 * objects and loads each linked container into DocumentContainers, keyed by the container's
 * ObjName.
 */
using System.Collections.Generic;
using System.Linq;

namespace Renmenex.Contact
{
	public class Documents : List<Document>
	{
		private int mContactId = 0;
		private int mDocumentTypeId = 0;
		private Renmenex.ContentUpdate.Containers mDocumentContainers = new ContentUpdate.Containers();

		public int ContactId
  {
			get
			{
				return mContactId;
			}
			set
			{
				mContactId = value;
			}
		}

		public int DocumentTypeId
  {
			get
			{
				return mDocumentTypeId;
			}
			set
			{
				mDocumentTypeId = value;
			}
		}

		public Renmenex.ContentUpdate.Containers DocumentContainers
  {
			get
			{
				return mDocumentContainers;
			}
			set
			{
				mDocumentContainers = value;
			}
		}

		public void Load()
  {
			// Both ContactId and DocumentTypeId must be positive; otherwise Load leaves the list
			// unchanged.
			if (mDocumentTypeId > 0 && mContactId > 0)
   {
				string cmdText = "select * from cr_document where fk_contact_id=" + mContactId + " and fk_documenttype_id=" + mDocumentTypeId;
				System.Data.SqlClient.SqlDataReader reader = DB.ExecuteReader(cmdText);
				while (reader.Read())
    {
					Document doc = new Document();
					doc.Id = Renmenex.Contact.DBTools.ToInt32(reader["ID"].ToString());
					doc.ContactId = Renmenex.Contact.DBTools.ToInt32(reader["fk_contact_id"]);
					doc.ContainerId = Renmenex.Contact.DBTools.ToInt32(reader["fk_documentobj_id"]);
					// Taken from the filter rather than the row; the WHERE clause makes them
					// equal.
					doc.DocumentTypeId = DocumentTypeId;
					this.Add(doc);

					// Containers are kept only in DocumentContainers, so each Document's own
					// Container property stays null here.
					Renmenex.ContentUpdate.Container container = new ContentUpdate.Container();
					container.Load(doc.ContainerId);
					mDocumentContainers.AddObj(container.ObjName, container);
				}
				reader.Close();
			}
		}
	}
}
