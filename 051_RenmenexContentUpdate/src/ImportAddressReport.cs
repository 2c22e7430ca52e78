/*
 * Collects the outcome of an address import: counters for added, updated and failed contacts, plus
 * a list of per-row failure records. Each failure becomes an ImportAddressInfo, built either from
 * a Contact object or from each row of the first table of a DataSet. The counters are plain
 * settable properties that AddFailure never touches, so callers keep them in step with the list
 * themselves. HasDuplicate scans the failure list again on every read.
 */
using System.Collections.Generic;
using Renmenex.Contact;
using System.Collections;

namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// Part of <see cref="ImportAddressReport.ImportFailures"/> property.
    /// </summary>
    public class ImportAddressInfo
    {
        public ImportAddressInfo() { }

        /// <param name="atRow"> The row that be failed by importing.</param>
        public ImportAddressInfo(int atRow, Contact.Contact contact) :
            this(atRow, ReportStatus.Unknown, contact)
        {
        }

        /// <summary>
        /// With a null contact only the row and status are set, and the five string properties stay
        /// null.
        /// </summary>
        public ImportAddressInfo(int atRow, ReportStatus status, Contact.Contact contact)
        {
            this.ImportAtRow = atRow;
            this.Status = status;
            if (contact != null)
            {
                this.Supplement1 = contact.Supplement1;
                this.ContactId = contact.ContactID;
                this.SurName = contact.SurName;
                this.FirstName = contact.FirstName;
                this.Email = contact.Email;
            }
        }

        public int ImportAtRow
        {
            set;
            get;
        }

        public string Supplement1
        {
            set;
            get;
        }

        public string ContactId
        {
            set;
            get;
        }

        public string SurName
        {
            set;
            get;
        }

        public string FirstName
        {
            set;
            get;
        }

        public string Email
        {
            set;
            get;
        }

        public ReportStatus Status
        {
            set; get;
        }
    }

    /// <summary>
    /// Status of Import task.
    /// </summary>
    public enum ReportStatus
    {
        /// <summary>
        /// Unknown status.
        /// </summary>
        Unknown = 0,
        /// <summary>
        /// Duplicated.
        /// </summary>
        Duplicate,
        /// <summary>
        /// Throws an exception.
        /// </summary>
        ThrowException,
        /// <summary>
        /// Invalid E-Mail address.
        /// </summary>
        InvalidEmail,
    }

    public class ImportAddressReport
    {
        public ImportAddressReport()
        {
            this._importFailures = new List<ImportAddressInfo>();
        }

        /// <summary>
        /// Starts at zero and is changed only from outside; nothing here ties it to
        /// ImportFailures.Count.
        /// </summary>
        public int AddedContactCount
        {
            set;
            get;
        }

        public int UpdatedContactCount
        {
            set;
            get;
        }

        public int FailureContactCount
        {
            set;
            get;
        }

        /// <summary>
        /// True as soon as any recorded failure has Duplicate status; an empty list gives false.
        /// </summary>
        public bool HasDuplicate
        {
            get
            {
                foreach (ImportAddressInfo element in this.ImportFailures)
                {
                    if (element.Status == ReportStatus.Duplicate)
                        return true;
                }
                return false;
            }
        }

		/// <summary>
		/// Created once in the constructor and never replaced; the getter returns this same list,
		/// so items added through it skip AddFailure.
		/// </summary>
		private readonly IList<ImportAddressInfo> _importFailures;
		public IList<ImportAddressInfo> ImportFailures
		{
			get
			{
				return this._importFailures;
			}
		}

		/// <summary>
		/// Matches the two-argument ImportAddressInfo constructor by recording the failure with
		/// Unknown status.
		/// </summary>
		public void AddFailure(int atRow, Contact.Contact contact)
		{
			this.AddFailure(atRow, ReportStatus.Unknown, contact);
		}

		public void AddFailure(int atRow, ReportStatus status, Contact.Contact contact)
		{
			ImportAddressInfo info = new ImportAddressInfo(atRow, status, contact);
			this._importFailures.Add(info);
		}

        /// <summary>
        /// Adds one entry per row of the first table, so a three-row result adds three failures
        /// that share the same atRow and status.
        /// </summary>
        public void AddFailure(int atRow, ReportStatus status, System.Data.DataSet ds)
        {
            // A null DataSet or a first table with no rows adds nothing.
            if (ds != null && ds.Tables[0] != null && ds.Tables[0].Rows.Count > 0)
            {
                foreach (System.Data.DataRow row in ds.Tables[0].Rows)
                {
                    ImportAddressInfo info = new ImportAddressInfo();
                    // Indexing a DataRow by a column name the table lacks throws, so a table
                    // without contact_id falls back to fk_contact_id.
                    try
                    {
                        info.ContactId = row["contact_id"].ToString();
                    }
                    catch
                    {
                        info.ContactId = row["fk_contact_id"].ToString();
                    }
                    // These columns have no fallback, so a table missing any of them throws out of
                    // the method, keeping entries already added for earlier rows.
                    info.FirstName = row["firstname"].ToString();
                    info.SurName = row["surname"].ToString();
                    info.Email = row["email"].ToString();
                    info.Supplement1 = row["supplement1"].ToString(); 
                    info.ImportAtRow = atRow;
                    info.Status = status;
                    this._importFailures.Add(info);          
                }
            }
        }
    }
}
