/*
 * Holds a labelled layout block: a column, a width percentage, a position, active and owner flags,
 * rights and its list of PropertyDetail fields. Unlike PropertyDetail, Rights here is a plain
 * settable list and stays null unless assigned.
 */
using System.Collections.Generic;
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Base
{
    public class PropertyStructure
    {
        public int Id { get; set; }
        public int PropertyBasicId { get; set; }
        public int Column { get; set; }
        public int ColumnWidthByPercent { get; set; }
        public int Position { get; set; } 
        public bool Active { get; set; }
        public string StructureLabel { get; set; }
        public bool IsOwner { get; set; }
        public List<Right> Rights { get; set; }
        public List<PropertyDetail> PropertyDetails { get; set; }
    }
}
