/*
 * Declares two groups of data types. Hotel and MeetingRoom are plain property bags whose nullable
 * numbers keep an absent count, size or distance as null instead of 0. The XML types are read with
 * XmlSerializer: each list class names the root element of one response, and XmlBaseList<T> maps
 * its rows and entries attributes and repeated result elements. XmlHotelConferenceroom alone
 * carries logic, parsing an embedded JSON string into XmlHotelConferenceroomQuantity on first
 * read.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Xml;
using Newtonsoft.Json;

namespace Renmenex.ContentUpdate.models {
    /// <summary>
    /// New instances hold null strings, arrays and nullable numbers, 0 for id and false for every
    /// bool flag, so an unset flag reads as false, not unknown.
    /// </summary>
    public class Hotel {
        // general info
        public int id { get; set; }
        public string name { get; set; }
        public string namezus { get; set; }
        public string gruppe { get; set; }
        public string chaincode { get; set; }

        public string strasse { get; set; }
        public string plz { get; set; }
        public string ort { get; set; }
        public string land { get; set; }

        public string sterne { get; set; }
        public bool kodexkonform { get; set; }
        public bool vdr_business { get; set; }
        public bool vdr_conference { get; set; }
        public bool vdr_green { get; set; }
        public bool barrierefrei { get; set; }

        public int? zimmer_anzahl { get; set; }
        public int? tagungsraum_anzahl { get; set; }

        public string messe_name { get; set; }
        public float? messe_entf { get; set; }
        public string ab_name { get; set; }
        public float? ab_entf { get; set; }
        public string bhf_name { get; set; }
        public float? bhf_entf { get; set; }
        public string flughafen_name { get; set; }
        public float? flughafen_entf { get; set; }

        public string beschreibung_de { get; set; }
        public string beschreibung_en { get; set; }
        public string conferenceroomdescription_de { get; set; }
        public string conferenceroomdescription_en { get; set; }
        public string wellness_de { get; set; }
        public string wellness_en { get; set; }

        // geo info
        public float? longitude { get; set; }
        public float? latitude { get; set; }

        // price
        public string waehrung { get; set; }

        // tech
        public string internet_zimmer_lan { get; set; }
        public string internet_zimmer_wlan { get; set; }
        public string internet_tagungsraum_lan { get; set; }
        public string internet_tagungsraum_wlan { get; set; }
        public int? parkplaetze_eigene_anzahl { get; set; }
        public float? parkplaetze_eigene_protag { get; set; }
        public float? parkplaetze_eigene_prostunde { get; set; }
        public int? parkplaetze_fremde_anzahl { get; set; }
        public float? parkplaetze_fremde_protag { get; set; }
        public float? parkplaetze_fremde_prostunde { get; set; }

        public float? bewertung { get; set; }
        public string typ { get; set; }

        /// <summary>
        /// Null, not empty, when unset; check before iterating.
        /// </summary>
        public string[] images { get; set; }
        public string video { get; set; }

        /// <summary>
        /// Nested rooms use MeetingRoom; null when none were set.
        /// </summary>
        public MeetingRoom[] tagungsraeume { get; set; }

        /// <summary>
        /// Unlike the other distances this is a string, so it holds text as assigned rather than a
        /// number.
        /// </summary>
        public string centre_entf { get; set; }
    }

    /// <summary>
    /// Seating capacities per layout are nullable so an unknown capacity stays null; the feature
    /// flags default to false.
    /// </summary>
    public class MeetingRoom {
        public int id { get; set; }
        public int? anbieterid { get; set; }
        public string name { get; set; }

        public float? raumgroesse { get; set; }
        public float? raumhoehe { get; set; }
        public float? raumlaenge { get; set; }
        public float? raumbreite { get; set; }
        public int? paxuform { get; set; }
        public int? paxparlament { get; set; }
        public int? paxstuhlreihen { get; set; }
        public int? paxbankett { get; set; }
        public int? paxblock { get; set; }
        public int? paxcabaret { get; set; }
        public bool tageslicht { get; set; }
        public bool klimaanlage { get; set; }
        public bool kfz_befahrbar { get; set; }
        public bool verdunkelbar { get; set; }
        public bool ohnesaeulen { get; set; }
        public bool barrierefrei { get; set; }
        public string image { get; set; }
    }

    /// <summary>
    /// XmlSerializer ignores [Serializable]; it needs the public parameterless constructor and an
    /// XmlRoot name matching the document's root element, case included, or Deserialize throws.
    /// </summary>
    [Serializable]
    [XmlRoot("getPlaces")]
    public class XmlPlaceList : XmlBaseList<XmlPlace> {

    }
    public class XmlPlace {
        [XmlElement("place_id")]
        public int place_id { get; set; }

        [XmlElement("status")]
        public string status { get; set; }

        /// <summary>
        /// Change times stay as text; no date parsing happens on load.
        /// </summary>
        [XmlElement("change_time")]
        public string change_time { get; set; }

        [XmlElement("cityid")]
        public string cityid { get; set; }

        [XmlElement("language")]
        public string language { get; set; }

        [XmlElement("type")]
        public string type { get; set; }

        [XmlElement("name")]
        public string name { get; set; }

        [XmlElement("name_blank")]
        public string name_blank { get; set; }

        /// <summary>
        /// An absent element leaves null, but an empty element cannot be parsed as a number; only
        /// xsi:nil marks an explicit null.
        /// </summary>
        [XmlElement("geodata_latitude")]
        public double? geodata_latitude { get; set; }

        [XmlElement("geodata_longitude")]
        public double? geodata_longitude { get; set; }
    }

    [Serializable]
    [XmlRoot("getHotelVideos")]
    public class XmlHotelVideoList : XmlBaseList<XmlHotelVideo> {

    }
    public class XmlHotelVideo {
        [XmlElement("hotelid")]
        public int hotelid { get; set; }

        [XmlElement("language")]
        public string language { get; set; }

        [XmlElement("video_url")]
        public string video_url { get; set; }
    }

    [Serializable]
    [XmlRoot("getHotelImages")]
    public class XmlHotelImageList : XmlBaseList<XmlHotelImage> {

    }
    public class XmlHotelImage {
        [XmlElement("hotelid")]
        public int hotelid { get; set; }

        [XmlElement("description")]
        public string description { get; set; }

        /// <summary>
        /// Width and height are kept as text, so empty or non-numeric values load without error and
        /// must be parsed by the reader.
        /// </summary>
        [XmlElement("image_width")]
        public string image_width { get; set; }

        [XmlElement("image_height")]
        public string image_height { get; set; }

        [XmlElement("image_filename")]
        public string image_filename { get; set; }

        [XmlElement("image_mimetype")]
        public string image_mimetype { get; set; }

        [XmlElement("image_url")]
        public string image_url { get; set; }

        [XmlElement("image_thumb_url")]
        public string image_thumb_url { get; set; }
    }

    [Serializable]
    [XmlRoot("getHotelConferencerooms")]
    public class XmlHotelConferenceroomList : XmlBaseList<XmlHotelConferenceroom> {

    }
    public class XmlHotelConferenceroom {
        [XmlElement("hotelid")]
        public int hotelid { get; set; }

        [XmlElement("name")]
        public string name { get; set; }

        /// <summary>
        /// Kept as text, so any value loads without a parse error.
        /// </summary>
        [XmlElement("squaremeter")]
        public string squaremeter { get; set; }

        // json string of HotelConferenceroomQuantity
        [XmlElement("quantities")]
        public string quantities { get; set; }

        /// <summary>
        /// Cache behind Quantity; private, so XmlSerializer neither writes nor reads it.
        /// </summary>
        XmlHotelConferenceroomQuantity _quantity = null;
        /// <summary>
        /// Parses quantities on first read and caches the object, e.g. '{"block":20,"u":15}' gives
        /// block 20, u 15 and null for the rest. An empty value or one starting with '[' yields
        /// null and is checked again on each read. Setting Quantity does not change quantities, and
        /// a later change to quantities is not seen once cached. Being public and writable, it is
        /// also serialized as a Quantity element.
        /// </summary>
        public XmlHotelConferenceroomQuantity Quantity {
            get {
                if (_quantity == null && !string.IsNullOrEmpty(quantities) && !quantities.StartsWith("[")) {
                    _quantity = JsonConvert.DeserializeObject<XmlHotelConferenceroomQuantity>(quantities);
                }
                return _quantity;
            }
            set {
                _quantity = value;
            }
        }
    }
    /// <summary>
    /// Json.NET matches these names to JSON keys, ignoring case when no exact match exists; missing
    /// keys stay null.
    /// </summary>
    public class XmlHotelConferenceroomQuantity {
        public int? block { get; set; }
        public int? u { get; set; }
        public int? parliamentary { get; set; }
        public int? banquet { get; set; }
        public int? theater { get; set; }
        public int? cabaret { get; set; }

    }
    [Serializable]
    [XmlRoot("getHotelDescriptions")]
    public class XmlHotelDescriptionList : XmlBaseList<XmlHotelDescription> {

    }
    public class XmlHotelDescription {
        /// <summary>
        /// Rows link to a hotel by hotelid; type and language say which text the content is.
        /// </summary>
        [XmlElement("hotelid")]
        public int hotelid { get; set; }

        [XmlElement("type")]
        public string type { get; set; }

        [XmlElement("language")]
        public string language { get; set; }

        [XmlElement("content")]
        public string content { get; set; }
    }

    [Serializable]
    [XmlRoot("getCities")]
    public class XmlCityList : XmlBaseList<XmlCity> {

    }
    /// <summary>
    /// Same shape as XmlPlace, with countryid in place of cityid.
    /// </summary>
    public class XmlCity {
        [XmlElement("city_id")]
        public int city_id { get; set; }

        [XmlElement("status")]
        public string status { get; set; }

        [XmlElement("change_time")]
        public string change_time { get; set; }

        [XmlElement("countryid")]
        public string countryid { get; set; }

        [XmlElement("language")]
        public string language { get; set; }

        [XmlElement("name")]
        public string name { get; set; }

        [XmlElement("name_blank")]
        public string name_blank { get; set; }

        [XmlElement("geodata_latitude")]
        public double? geodata_latitude { get; set; }

        [XmlElement("geodata_longitude")]
        public double? geodata_longitude { get; set; }
    }

    [Serializable]
    [XmlRoot("getChains")]
    public class XmlChainList : XmlBaseList<XmlChain> {

    }
    public class XmlChain {
        [XmlElement("chain_id")]
        public int chain_id { get; set; }

        [XmlElement("change_time")]
        public string change_time { get; set; }

        [XmlElement("language")]
        public string language { get; set; }

        /// <summary>
        /// The chain number is text and separate from the numeric chain_id.
        /// </summary>
        [XmlElement("number")]
        public string number { get; set; }

        [XmlElement("name")]
        public string name { get; set; }
    }

    [Serializable]
    [XmlRoot("getHotels")]
    public class XmlHotelList : XmlBaseList<XmlHotel> {

    }

    /// <summary>
    /// Nearly every field is a string, including coordinates, counts, sizes and flags, so values
    /// load exactly as sent and need conversion before numeric or boolean use.
    /// </summary>
    public class XmlHotel {
        [XmlElement("hotel_id")]
        public int hotel_id { get; set; }

        /// <summary>
        /// Visibility is a string, not a bool, so its values must be compared as text.
        /// </summary>
        [XmlElement("visible")]
        public string visible { get; set; }

        [XmlElement("register_time")]
        public string register_time { get; set; }

        [XmlElement("change_time")]
        public string change_time { get; set; }

        [XmlElement("name")]
        public string name { get; set; }

        [XmlElement("name_blank")]
        public string name_blank { get; set; }

        [XmlElement("address_street")]
        public string address_street { get; set; }

        [XmlElement("address_additional")]
        public string address_additional { get; set; }

        [XmlElement("address_department")]
        public string address_department { get; set; }

        [XmlElement("address_zipcode")]
        public string address_zipcode { get; set; }

        /// <summary>
        /// Text, while XmlCity.city_id is an int, so joining a hotel to its city needs a
        /// conversion; chainid and XmlChain.chain_id differ the same way.
        /// </summary>
        [XmlElement("address_cityid")]
        public string address_cityid { get; set; }

        [XmlElement("address_location_alternative")]
        public string address_location_alternative { get; set; }

        [XmlElement("address_area")]
        public string address_area { get; set; }

        [XmlElement("address_countryid")]
        public string address_countryid { get; set; }

        [XmlElement("chainid")]
        public string chainid { get; set; }

        [XmlElement("geodata_latitude")]
        public string geodata_latitude { get; set; }

        [XmlElement("geodata_longitude")]
        public string geodata_longitude { get; set; }

        [XmlElement("category")]
        public string category { get; set; }

        [XmlElement("count_rooms")]
        public string count_rooms { get; set; }

        [XmlElement("count_conferencerooms")]
        public string count_conferencerooms { get; set; }

        [XmlElement("min_size_conferencerooms")]
        public string min_size_conferencerooms { get; set; }

        [XmlElement("max_size_conferencerooms")]
        public string max_size_conferencerooms { get; set; }

        [XmlElement("has_videos")]
        public string has_videos { get; set; }

        [XmlElement("has_awards")]
        public string has_awards { get; set; }

        [XmlElement("has_premium_option")]
        public string has_premium_option { get; set; }

        [XmlElement("is_top_preferred")]
        public string is_top_preferred { get; set; }
    }

    /// <summary>
    /// Base for every list type above: rows and entries come from attributes of the root element,
    /// and a missing one leaves 0; each repeated result child becomes one item of Result, in
    /// document order.
    /// </summary>
    public class XmlBaseList<T> {
        [XmlAttribute("rows")]
        public int rows { get; set; }

        [XmlAttribute("entries")]
        public int entries { get; set; }

        [XmlElement("result")]
        public List<T> Result { get; set; }
    }
}
