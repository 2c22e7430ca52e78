/*
 * Describes one field for editing: its layout, labels, values, data sources and the rights the
 * user holds on it. Rights is built once, on first read, from the comma-separated DetailRights
 * text and then cached. IsAddNew and IsModify both read that list, and FullControl grants both.
 */
using System.Collections.Generic;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Dto;

namespace Renmenex.ContentProperty.Domain.Base
{
    public class PropertyDetail
    {
		public int Id { get; set; }
		public int LanguageId { get; set; }
		public int PropertyStructureId { get; set; } 
        public bool Mandatory { get; set; } 
        public bool DateAndTime { get; set; }
        public int MaxNumberOfValues { get; set; } 
        public string DefaultValue { get; set; }
        public int Position { get; set; } 
        public bool Active { get; set; }
        public int RowNumber { get; set; } 
        public int PercentWidth { get; set; }
	    public string FieldLabel { get; set; }
        public string FieldLabel2 { get; set; }
        public string FieldLabel3 { get; set; }

	    public List<ContentPropertyValueDto> Values { get; set; }        
        public List<ContentPropertyValueDto> DataSource { get; set; }
        public List<DetailDefaultValuesDto> DetailDefaultValues { get; set; }

        public int PropertyFieldId { get; set; }
        public FieldKey PropertyFieldKey { get; set; }
        public string PropertyFieldName { get; set; }
        public string Description { get; set; }        
        public FieldType FieldTypeKey { get; set; }       
        public bool IsOwner { get; set; }
        public LoginRole? ContactLoginRole { get; set; }
        public List<DataSourceDto> ContactDataSource { get; set; }
        public List<DataSourceDto> ContactLoginDataSource { get; set; }
        public List<DataSourceDto> OriginDataSource { get; set; }
        public List<GroupTypeDto> GroupTypeDataSource { get; set; }
        public List<RightDto> RightDataSource { get; set; }

        /// <summary>
        /// Comma-separated numeric right ids, such as "3,x, 7"; both accessors are protected, so
        /// only this class or a subclass can set it.
        /// </summary>
        protected string DetailRights { get; set; }
        /// <summary>
        /// Stays null until Rights is first read; after that the cached list is returned, so later
        /// changes to DetailRights are not picked up.
        /// </summary>
        private List<Right> _rights = null;
        public List<Right> Rights
        {
            get
            {
                if (_rights == null)
                {
                    _rights = new List<Right>();
                    // Null, empty or blank text gives an empty list, so IsAddNew and IsModify are
                    // false.
                    if (!string.IsNullOrWhiteSpace(DetailRights))
                    {
                        var ids = DetailRights.Split(',');
                        foreach (var i in ids)
                        {
                            int d = 0;
                            // Tokens that are not integers are skipped, and duplicates are kept.
                            // For "3,x, 7" the result is rights 3 and 7, because TryParse accepts
                            // surrounding spaces. The cast does not check that the number is a
                            // defined Right value.
                            if (int.TryParse(i, out d))
                            {
                                _rights.Add((Right)d);
                            }
                        }
                    }
                }
                return _rights;
            }
        }

        public bool IsAddNew
        {
            get
            {
                return Rights.Contains(Right.FullControl) ||
                        Rights.Contains(Right.AddNew);
            }
        }

        public bool IsModify
        {
            get
            {
                return Rights.Contains(Right.FullControl) || 
                       Rights.Contains(Right.Modification);
            }
        }
    }
}
