/*
 * Holds a property setting's basic row: its id, client id, web object id, an active flag and, in
 * the Lang region, its name text; no behaviour.
 */
using Renmenex.ContentProperty.Domain.Code; 

namespace Renmenex.ContentProperty.Domain.Base
{
    public class PropertyBasic
    {
        public int Id { get; set; }
        public int ClientId { get; set; }
        public int ObjWebId { get; set; } 
        public bool Active { get; set; }

        #region Lang
        public string PropertySettingName { get; set; } 
        #endregion
    }
}
