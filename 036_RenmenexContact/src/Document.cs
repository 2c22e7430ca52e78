/*
 * One cr_document row linking a contact, a document type and a content container. LoadByContainer
 * fills the fields from the row for a container id and loads that container. Delete removes the
 * row and then the container, and Save passes all four ids to the CR_SaveDocument procedure.
 */
using System.Linq;
using System.Data;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
	public class Document
	{
		public Document()
		{
			Id = 0;
		}

		public Renmenex.ContentUpdate.Container Container { get; set; }
		public int ContainerId { get; set; }

		public int ContactId { get; set; }
		public int Id { get; set; }
		public int DocumentTypeId { get; set; }

		public void Load()
  {
		}

		/// <summary>
		/// Document Info aus der Datenbank anhand der Parameter <paramref name="containerid"/> holen und ins Document-Objekt laden
		/// </summary>
		/// <param name="containerid">Container ID</param>
		public void LoadByContainer(int containerid)
  {
			string cmdText = "select * from cr_document where fk_documentobj_id=" + containerid;
			System.Data.SqlClient.SqlDataReader reader = DB.ExecuteReader(cmdText);
			// If several rows share the container id, each row overwrites the fields and loads a
			// new Container, so the last row wins. With no rows, every field keeps its current
			// value.
			while (reader.Read())
   {

				Id = Renmenex.Contact.DBTools.ToInt32(reader["ID"].ToString());
				ContactId = Renmenex.Contact.DBTools.ToInt32(reader["fk_contact_id"]);
				ContainerId = Renmenex.Contact.DBTools.ToInt32(reader["fk_documentobj_id"]);
				DocumentTypeId = Renmenex.Contact.DBTools.ToInt32(reader["fk_documenttype_id"]);
				Container = new ContentUpdate.Container();
				Container.Load(ContainerId);
			}

			reader.Close();
		}

		public void Delete()
  {
			// The row goes first; the container is deleted only if one was loaded, for example by
			// LoadByContainer.
			DB.Execute("DELETE FROM CR_DOCUMENT WHERE id = " + this.Id);
			if (Container != null)
   {
				Container.Delete();
			}
		}

		public void Save()
  {
			// A Document from the constructor has Id 0, and the procedure receives that value as
			// @id along with the contact, type and container ids.
			SqlParameter[] param = new SqlParameter[4];
			param[0] = new SqlParameter("@id", SqlDbType.Int);
			param[0].Value = this.Id;
			param[1] = new SqlParameter("@fk_contact_id", SqlDbType.Int);
			param[1].Value = this.ContactId;
			param[2] = new SqlParameter("@fk_documenttype_id", SqlDbType.Int);
			param[2].Value = this.DocumentTypeId;
			param[3] = new SqlParameter("@fk_documentobj_id", SqlDbType.Int);
			param[3].Value = this.ContainerId;
			int iSave = DB.ExecuteNonQuerySP("CR_SaveDocument", param);
		}
	}
}
