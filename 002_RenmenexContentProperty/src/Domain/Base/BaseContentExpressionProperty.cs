/*
 * Plain object carrying an expression's id, web object id, origin id, active flag and text. It has
 * no table or column attributes, and all its value fields are non-nullable.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    public class BaseContentExpressionProperty
    {
        #region "Properties"
        public int Id { get; set; }

        public int ObjIdWeb { get; set; }
        public int ObjContentOriginId { get; set; }
        public bool Active { get; set; }
        public string ContentValue { get; set; }


        #endregion
    }
}
