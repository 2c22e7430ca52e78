/*
 * Plain value types and enums for city places, hotel exchange sources and import instructions with
 * XML input and output node names.
 */
using System.Xml.Serialization;

namespace Renmenex.ContentUpdate
{
    public enum CityPlaceType { airport, fair, railstation }
    public enum HotelExchangeSource { Aloom, MiceAccess }

    public struct CityPlace
    {
        public string Name;
        public double DistanceTo;
    }

    public struct ImportInstruction
    {
        public string XmlInReference;
        public string XmlInNode;
        public string XmlOutNode;
    }
}
