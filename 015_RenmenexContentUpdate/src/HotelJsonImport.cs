/*
 * Imports hotel records from one or two web sources into a content list, and keeps that list, its
 * image and meeting-room sublists and the related detail pages in step with each feed. OnStart
 * reads a settings object. For each active source, ImportHotelFromWebService then fetches hotels:
 * either a JSON feed, or several paginated XML endpoints merged by GetAllDataFromXmlWebService. It
 * builds the field mappers, compares the feed with the previous run's saved JSON snapshot and
 * calls ImportData. ImportData adds, updates or deletes entries through SetEntry and its helpers,
 * then starts a publish workflow. The mappers, the loaded list and the city-centre coordinates are
 * instance fields, and they must be filled by OnStart and BuildMappers before ImportData runs.
 */
#define DEBUG

using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace Renmenex.ContentUpdate
{
  /// <summary>
  /// OnStart is the entry point, and the fields below carry state from one step of a run to the
  /// next.
  /// </summary>
  public class HotelJsonImport : ProcessBase
  {
    /// <summary>
    /// Collects exception messages from JSON fetching and parsing, image handling and room updates.
    /// </summary>
    private List<string> log = new List<string>();

    /// <summary>
    /// Hotel mapper nodes start with this prefix, and SetEntry strips its length to find the model
    /// property, so node "ao_name" reads the hotel's "name".
    /// </summary>
    private string prefixHotel = "ao_";
    /// <summary>
    /// Room mapper nodes start with this prefix, and its six characters are stripped, so node
    /// "ao_to_name" reads the meeting room's "name".
    /// </summary>
    private string prefixRoom = "ao_to_";

    /// <summary>
    /// Keyed by the mapping object's name. Each instruction says which list field (XmlInNode)
    /// receives which model property. Both dictionaries are rebuilt by BuildMappers.
    /// </summary>
    private Dictionary<string, ImportInstruction> mapperHotel;
    private Dictionary<string, ImportInstruction> mapperRoom;

    /// <summary>
    /// OnStart points both paths at the same application folder, so the JSON snapshots and the XML
    /// caches live side by side.
    /// </summary>
    private string jsonFolderPath = string.Empty;
    private string xmlFolderPath = string.Empty;

    /// <summary>
    /// The hotel list loaded by BuildMappers. ImportData does no list work when it is null.
    /// </summary>
    private ObjectSet _culist;
    /// <summary>
    /// A new client is assigned on each GetJSON download and on each XML request.
    /// </summary>
    private System.Net.WebClient _webClient;

    /// <summary>
    /// Its text is written into the centre-distance field, in each language, when a hotel has
    /// neither coordinates nor a complete address.
    /// </summary>
    private Field _noValueLabelField;

    /// <summary>
    /// Filled from settings in OnStart. A failed parse leaves 0.0, and all distances are then
    /// measured from latitude 0, longitude 0.
    /// </summary>
    private double _longitudeCityCenter = 0.0;
    private double _latitudeCityCenter = 0.0;
    private string _googleApiKey = string.Empty;

    /// <summary>
    /// Defaults for the XML service. OnStart overwrites the root URL, user name and password from
    /// settings before the XML source is queried.
    /// </summary>
    private string _rootUrl = "https://xml.mice-access.com";
    private string _username = "YOUR_USERNAME";
    private string _password = "YOUR_PASSWORD";
    /// <summary>
    /// Cache file names inside xmlFolderPath. The files are kept between runs and refreshed by age.
    /// </summary>
    private string _allCitiesXmlFilename = "AllCities.xml";
    private string _allPlacesXmlFilename = "AllPlaces.xml";
    /// <summary>
    /// Radius in kilometres. Only cities whose coordinates lie within it of the configured centre
    /// are used in hotel queries.
    /// </summary>
    private int _distanceFromDefinedCity = 30;

    /// <summary>
    /// Settings object read in OnStart. GetAllDataFromXmlWebService also writes the selected city
    /// ids back into it.
    /// </summary>
    private Obj settingCont;

    public override void OnStart()
    {
      this.jsonFolderPath =
          System.Web.HttpContext.Current.Server.MapPath("~/HotelExchange/");
      this.xmlFolderPath =
          System.Web.HttpContext.Current.Server.MapPath("~/HotelExchange/");

      // Loaded once per run, so UpdateHotelCoordinate can read its value in each language.
      this._noValueLabelField = new Field();
      this._noValueLabelField.WebId = this.Workflow.Obj.Web.Id;
      this._noValueLabelField.LoadByName(
          "Hotel_Labelling_CenterDistance_NoValue");

      // Every later setting is read from this child object, including the URL template, key, city,
      // API key and centre coordinates.
      settingCont = this.Workflow.Obj.Objects["aloom-di-settings"];
      var jsonUrl = settingCont.Fields["aloom_di_url"].Value;
      var webKey = settingCont.Fields["aloom_di_key"].Value;
      var city = settingCont.Fields["aloom_di_city"].Value;
      this._googleApiKey = settingCont.Fields["google_apikey"].Value;

      // The TryParse results are not checked, so an empty or unparsable setting silently leaves
      // the centre at 0.0.
      double.TryParse(settingCont.Fields["aloom_di_longitude"].Value,
          out this._longitudeCityCenter);
      double.TryParse(settingCont.Fields["aloom_di_latitude"].Value,
          out this._latitudeCityCenter);

      // Both sources may be active in the same run. Both write the same "<city>.json" snapshot, so
      // the second import compares against what the first import has just saved.
      if (settingCont.Fields["aloom_di_active"].Checked)
      {
        WriteMessage("ImportHotelFromWebService Aloom");
        // Both placeholder styles, "[KEY]" and "=KEY", are filled in. "&amp;" is unescaped because
        // the URL is stored HTML-encoded.
        jsonUrl = jsonUrl.Replace("[KEY]", webKey).Replace("[ORT]", city).Replace("&amp;", "&");
        jsonUrl = jsonUrl.Replace("=KEY", "=" + webKey).Replace("=ORT", "=" + city).Replace("&amp;", "&");
        WriteMessage(string.Format("Service URL: {0}", jsonUrl));
        this.ImportHotelFromWebService(city, jsonUrl, HotelExchangeSource.Aloom);
      }

      // The XML source needs only the city and the credentials. It uses the same city file name
      // for its snapshot.
      if (settingCont.Fields["mice-access_di_active"].Checked)
      {
        WriteMessage("ImportHotelFromWebService MiceAccess");
        this._rootUrl = settingCont.Fields["mice-access_Service"].Value;
        this._username = settingCont.Fields["mice-access_Account"].Value;
        this._password = settingCont.Fields["mice-access_Password"].Value;
        // The XML path never reads url; GetAllDataFromXmlWebService builds its requests from
        // _rootUrl.
        this.ImportHotelFromWebService(city, jsonUrl, HotelExchangeSource.MiceAccess);
      }
    }

    /// <summary>
    /// Fetches the hotel array for one source, imports it, then saves the raw feed as the new
    /// snapshot and as a dated archive copy. A null array, for example from a failed JSON parse,
    /// skips the import and the saving. An empty array is still imported, which clears the list in
    /// ImportData.
    /// </summary>
    private void ImportHotelFromWebService(string city, string url, HotelExchangeSource source)
    {
      models.Hotel[] hotels = null;
      string newHotelJson;

      if (source == HotelExchangeSource.Aloom)
      {
        newHotelJson = GetJSON(url);
        hotels = ParseJSON(newHotelJson);
      }
      else
      {
        hotels = GetAllDataFromXmlWebService();
        // The merged XML result is serialized to JSON, so both sources are saved and later
        // compared in the same shape.
        newHotelJson = Newtonsoft.Json.JsonConvert.SerializeObject(hotels);
      }

      if (hotels != null)
      {
        // Must run before ImportData, which reads mapperHotel and _culist.
        BuildMappers();

        //get old data
        string filename = Path.Combine(this.jsonFolderPath, city + ".json");
        // Read before the write below replaces the file, so it still holds the previous run's
        // feed. A missing file or a read error gives an empty string.
        string oldHotelJson = GetJSON(filename);

        models.Hotel[] historyHotels;
        if (!string.IsNullOrEmpty(oldHotelJson))
        {
          historyHotels = ParseJSON(GetJSON(filename));
        }
        else
        {
          // With no history, every hotel that matches an existing entry is treated as changed.
          historyHotels = new models.Hotel[] { };
        }

        this.ImportData(hotels, historyHotels);

        //Save JSON
        try
        {
          if (!Directory.Exists(this.jsonFolderPath))
          {
            Directory.CreateDirectory(this.jsonFolderPath);
          }

          System.IO.File.WriteAllText(filename, newHotelJson, System.Text.Encoding.UTF8);

          //history
          var historyFolder = Path.Combine(this.jsonFolderPath, "Archive/" + DateTime.Now.ToString("yyyy-MM-dd"));
          if (!Directory.Exists(historyFolder))
          {
            Directory.CreateDirectory(historyFolder);
          }

          filename = Path.Combine(historyFolder, city + ".json");
          System.IO.File.WriteAllText(filename, newHotelJson, System.Text.Encoding.UTF8);
        }
        catch (Exception e)
        {
          WriteMessage("HotelJsonImport Create JSON history error: " + e.Message);
        }

        WriteMessage("HotelJsonImport");
      }
      else
      {
        WriteMessage("invalid data");
      }
    }

    /// <summary>
    /// Syncs the list with the valid hotels. Known ids are rewritten when their JSON differs from
    /// history, unknown ids are added, and keyed entries missing from the valid set are deleted
    /// unless they are flagged as manual. A missing or empty hotel set instead deletes every
    /// container. Each changed entry starts its Save workflow, is marked for sync and has its
    /// detail pages' URL rewrites updated. The parent of the first detail page found is published
    /// once at the end.
    /// </summary>
    private void ImportData(models.Hotel[] hotels, models.Hotel[] historyHotels)
    {
      // The id mapping is the first hotel mapper that has an XmlInReference. Its node, such as
      // "ao_id", becomes the grid column "fieldao_id", and that column's integer values key the
      // existing entries by their container id.
      var hotelIdMapping = this.mapperHotel.Values.FirstOrDefault(v => !string.IsNullOrEmpty(v.XmlInReference));
      var dicHotelKeys = this.BuildKeyList(this._culist, "field" + hotelIdMapping.XmlInNode, "ID");

      var changed = false;
      Obj rootPage = null;
      if (_culist != null && hotels != null && hotels.Length > 0)
      {
        WriteMessage(string.Format("Process {0} hotels ", hotels.Length));

        //CU does not allow two entries with same Ids
        var validHotels = new List<models.Hotel>();
        foreach (var hotel in hotels)
        {

          // Hotels failing CheckValidHotel are neither added nor updated, and the deletion pass
          // below removes their existing entries.
          if (CheckValidHotel(hotel))
          {
            validHotels.Add(hotel);

            Container newEntry = new Container();
            var hasNewChanges = false;
            if (dicHotelKeys.ContainsKey(hotel.id))
            {
              // Change detection compares whole serialized records. A hotel absent from the
              // snapshot compares against "" and is rewritten.
              var oldHotel = historyHotels.FirstOrDefault(hist => hist.id == hotel.id);

              var currentJson = JsonConvert.SerializeObject(hotel);
              var oldJson = oldHotel == null ? "" : JsonConvert.SerializeObject(oldHotel);

              if (currentJson != oldJson)
              {
                // Container(id) opens the existing entry. The empty Container created above stays
                // unused when nothing changed.
                newEntry = new Container(dicHotelKeys[hotel.id]);
                this.SetEntry(newEntry, hotel);
                // hasNewChanges is set whatever SetEntry returns, so the workflow, sync and URL
                // steps run for every rewritten or added hotel.
                hasNewChanges = true;

                UtilCommon.UpdateParentPagename(
                    newEntry.ParentPages, newEntry.Fields);
              }
            }
            else
            {
              newEntry = this._culist.AddEntry();
              this.SetEntry(newEntry, hotel);
              hasNewChanges = true;

              UtilCommon.UpdateParentPagename(
                  newEntry.ParentPages, newEntry.Fields);
            }

            if (hasNewChanges)
            {
              changed = true;
              //Run create event
              if (newEntry.Events["Save"].Workflow.Id > 0)
              {
                try
                {
                  newEntry.Events["Save"].Workflow.Start();
                }
                catch (Exception)
                {
                  WriteMessageDebug("Save event error on object " + newEntry.Id);
                }
              }

              var webIds = Utility.GetWebIds(newEntry);
              UtilPublishCheck.SetReferenceToSync(newEntry, webIds);

              // For the first changed hotel, the first page sets rootPage to its parent, and the
              // second page is updated before the loop breaks. For later hotels, only the first
              // page is updated and then the loop breaks. With pages A and B, both get their
              // rewrite updated and rootPage is A's parent.
              var detailPages = Utility.GetParentDetailPages(newEntry);
              foreach (var page in detailPages)
              {
                UpdateUrlRewrite(page);
                if (rootPage == null)
                {
                  rootPage = page.Parent;
                }
                else
                {
                  break;
                }
              }
            }
          }
          else
          {
            WriteMessage(string.Format("Invalid hotel {0}", hotel.id));
          }
        }

        WriteMessage(string.Format("Valid hotels {0}", hotels.Length));

        //remove
        foreach (var kvp in dicHotelKeys)
        {
          if (validHotels.FirstOrDefault(h => h.id == kvp.Key) == null)
          {
            var removeEntry =
                new Obj(dicHotelKeys[kvp.Key]);

            if (removeEntry.Fields["ao_manually"].Properties["value"].Value != "1")
            {
              WriteMessage("Delete hotel Id: " + kvp.Key);
              var webIds = Utility.GetWebIds(removeEntry);
              removeEntry.Delete();
              UtilPublishCheck.SetReferenceToSync(removeEntry, webIds);
            }
          }
        }

        //remove the entries with empty Id
        if (_culist != null)
        {
          var anyRemove = false;
          foreach (Obj e in this._culist.Containers)
          {
            if (e.Fields["ao_manually"].Properties["value"].Value != "1" &&
                e.Fields["ao_id"].Properties["value"].Value == "")
            {
              WriteMessage("Delete hotel with empty Id, CUEntry " + e.Id);
              var webIds = Utility.GetWebIds(e);
              e.Delete();
              anyRemove = true;
              UtilPublishCheck.SetReferenceToSync(e, webIds);
            }
          }

          if (anyRemove)
            Utility.ChangeAllStatusToModified(this._culist);
        }
      }
      else
      {
        // Reached when the hotel array is empty or the list is missing. Every container is
        // deleted, including those flagged as manual, and rootPage stays null, so no publish
        // follows.
        if (_culist != null)
        {
          var anyRemove = false;
          foreach (Obj e in this._culist.Containers)
          {
            var webIds = Utility.GetWebIds(e);
            e.Delete();
            anyRemove = true;
            UtilPublishCheck.SetReferenceToSync(e, webIds);
          }

          if (anyRemove)
          {
            changed = true;
            Utility.ChangeAllStatusToModified(this._culist);
          }
        }
      }

      //update publish
      if (changed && rootPage != null)
      {
        if (rootPage.Events["Publish"].Workflow.Id > 0)
        {
          WriteMessage(string.Format("Publish root page ({0}) for all modified detail pages.", rootPage.Id));
          rootPage.Events["Publish"].Workflow.Start();
        }
      }
    }

    //Update Url-Rewrite
    private void UpdateUrlRewrite(Obj page)
    {
      // Nothing is written when CheckUrlRewriteExisted reports this rewrite for the page and web,
      // or when the page property already holds the same value.
      var urlRewrite = UrlRewriteUtils.MakeUrlRewrite(page, string.Empty, string.Empty);
      if (!UrlRewriteUtils.CheckUrlRewriteExisted(page.Id, page.Web.Id, urlRewrite))
      {
        if (page.Properties["UrlRewrite"].Value != urlRewrite)
        {
          page.Properties["UrlRewrite"].Value = urlRewrite;

          // The DTO carries page id, name, language and the current contact id, so the rewrite
          // store is updated together with the page property.
          var dto = new UrlRewriteDto();
          dto.LanguageId = page.LanguageCode;
          dto.PageName = page.ObjName;
          dto.UndaObjectPageId = page.Id;
          dto.UrlRewrite = urlRewrite;
          dto.UserId = Identity.ContactId;

          UrlRewriteUtils.UpdateUrlRewrite(dto);
        }
      }
    }

    /// <summary>
    /// Loads the hotel list object set and reads the mapping settings from its master and from the
    /// master of its "ao_tagungsraeume" child. Each child object adds one ImportInstruction keyed
    /// by its name, and a repeated name keeps the first. When the loaded set is not of the
    /// ObjectSet class, the mappers are not rebuilt.
    /// </summary>
    private void BuildMappers()
    {
      WriteMessage("WebId: " + this.Workflow.Obj.Web.Id);

      var importSetting = this.Workflow.Obj.Web.FindObj("verwaltung_objekte_culist");

      this._culist = new ObjectSet();
      // Reloaded on each import, so a second source in the same run sees the entries the first one
      // created.
      this._culist.Load(importSetting.Id);

      if (_culist != null && _culist.ClassId == (int)CUClass.ObjectSet)
      {
        //get master
        var containerSetting = this._culist.GetMaster();

        this.mapperHotel = new Dictionary<string, ImportInstruction>();
        this.mapperRoom = new Dictionary<string, ImportInstruction>();
        foreach (Obj f in containerSetting.Objects)
        {
          if (!this.mapperHotel.ContainsKey(f.ObjName))
          {
            Debug.WriteLine("obj: " + f.ObjName);
            this.mapperHotel.Add(f.ObjName, new ImportInstruction
            {
              XmlInReference = f.Properties["XmlInReference"].Value,
              XmlInNode = f.Properties["XmlInNode"].Value,
              XmlOutNode = f.Properties["XmlOutNode"].Value
            });
          }
        }

        //room
        var roomContainer = containerSetting.Objects["ao_tagungsraeume"].GetMaster();
        foreach (Obj f in roomContainer.Objects)
        {
          if (!this.mapperRoom.ContainsKey(f.ObjName))
          {
            Debug.WriteLine("obj: " + f.ObjName);
            this.mapperRoom.Add(f.ObjName, new ImportInstruction
            {
              XmlInReference = f.Properties["XmlInReference"].Value,
              XmlInNode = f.Properties["XmlInNode"].Value,
              XmlOutNode = f.Properties["XmlOutNode"].Value
            });
          }
        }

        Debug.WriteLine("mapper count: " + this.mapperHotel.Count());
      }
    }

    /// <summary>
    /// Copies mapped hotel properties onto the entry, then recomputes the centre distance and syncs
    /// the images and meeting rooms. The entry is marked modified when any of these reports a
    /// change, and that flag is returned.
    /// </summary>
    private bool SetEntry(Container entry, models.Hotel hotel)
    {
      WriteMessage("importing hotel ID: " + hotel.id);
      var reader = new ObjectReader<models.Hotel>(hotel);
      var changed = false;

      foreach (var kvp in this.mapperHotel)
      {
        if (!string.IsNullOrEmpty(kvp.Value.XmlInNode))
        {
          // For node "ao_strasse", the three-character prefix is removed and the reader looks up
          // property "strasse" on the hotel.
          var property = kvp.Value.XmlInNode.Substring(prefixHotel.Length);

          try
          {
            // Null properties are skipped, so a missing value in the feed never clears a field.
            if (reader.Get(property) != null)
            {
              // Every line break style becomes an HTML break, so "a\r\nb\nc" is stored as "a<br
              // />b<br />c". The comparison uses the field's LongValue, so identical text is not
              // rewritten.
              var value = System.Text.RegularExpressions.Regex.Replace(reader.Get(property), @"\r\n?|\n", "<br />");
              if (value != entry.Objects[kvp.Value.XmlInNode].Properties["Value"].LongValue)
              {
                entry.Objects[kvp.Value.XmlInNode].Properties["Value"].Value = value;
                changed = true;
              }
            }
          }
          catch (Exception e)
          {
            WriteMessageDebug(
                string.Format("SetEntry entry '{0}', field '{1}', {2}", entry.Id, property, e.Message));
          }
        }
      }

      // The `|=` operator always evaluates its right side, so coordinates, images and rooms are
      // all processed even after an earlier change.
      changed |= UpdateHotelCoordinate(entry);

      WriteMessage("importing SetImageList");
      changed |= this.SetImageList(entry.Objects["ao_images"], hotel.images);

      WriteMessage("importing SetConferenceRoomList");
      changed |= this.SetConferenceRoomList(entry.Objects["ao_tagungsraeume"], hotel.tagungsraeume);

      if (changed)
      {
        WriteMessage("Change status to modified " + entry.Id);
        Utility.ChangeAllStatusToModified(entry);
      }

      return changed;
    }

    /// <summary>
    /// Fills ao_centre_entf in one of three ways: from stored coordinates, from a geocoded street,
    /// zip and city, or with the no-value label in each language. The distance is in kilometres,
    /// rounded to one decimal and formatted in the current culture, so 3.46 km becomes "3.5", or
    /// "3,5" where comma decimals apply. Returns whether the field text differs from its earlier
    /// value.
    /// </summary>
    private bool UpdateHotelCoordinate(Container hotelEntry)
    {
      var oldAo_centre_entf = hotelEntry.Fields["ao_centre_entf"].Value;
      double longitude = 0.0;
      double latitude = 0.0;
      double centreDistance = 0.0;

      Coordinates cityCenter = new Coordinates(this._latitudeCityCenter, this._longitudeCityCenter);
      // Both values are parsed in the current culture. If either fails, the address branch is
      // tried.
      if (double.TryParse(hotelEntry.Fields["ao_longitude"].Value, out longitude) &&
          double.TryParse(hotelEntry.Fields["ao_latitude"].Value, out latitude))
      {
        Coordinates hotelCoordinates = new Coordinates(latitude, longitude);
        centreDistance = cityCenter.DistanceTo(hotelCoordinates, UnitOfLength.Kilometers);

        hotelEntry.Fields["ao_centre_entf"].Value = Math.Round(centreDistance, 1).ToString(System.Globalization.CultureInfo.CurrentCulture);
      }
      else if (hotelEntry.Fields["ao_strasse"].Value != "" && hotelEntry.Fields["ao_plz"].Value != "" && hotelEntry.Fields["ao_ort"].Value != "")
      {
        //get hotel coordinates by address
        var address = string.Format("{0},{1},{2}", hotelEntry.Fields["ao_strasse"].Value, hotelEntry.Fields["ao_plz"].Value, hotelEntry.Fields["ao_ort"].Value);
        try
        {
          // Only the first geocoding result is used. An empty result list or a failed request is
          // caught and leaves the field as it was.
          var googleResult = Geolocation.GetLatLongByAddress(address, this._googleApiKey);

          latitude = googleResult.results[0].geometry.location.lat;
          longitude = googleResult.results[0].geometry.location.lng;

          Coordinates hotelCoordinates = new Coordinates(latitude, longitude);
          centreDistance = cityCenter.DistanceTo(hotelCoordinates, UnitOfLength.Kilometers);
          hotelEntry.Fields["ao_centre_entf"].Value = Math.Round(centreDistance, 1).ToString(System.Globalization.CultureInfo.CurrentCulture);
        }
        catch (Exception exp)
        {
          WriteMessageDebug(string.Format("UpdateHotelCoordinate for address '{0}' has error '{1}'", address, exp.Message));
        }
      }
      else
      {
        // The field and the label are switched to each language in turn, so the label is copied
        // per language.
        foreach (Language language in hotelEntry.Fields["ao_centre_entf"].Languages)
        {
          hotelEntry.Fields["ao_centre_entf"].LanguageCode = language.Id;
          this._noValueLabelField.LanguageCode = language.Id;
          hotelEntry.Fields["ao_centre_entf"].Value = this._noValueLabelField.Value;
        }
      }

      // The old value was read before any branch ran. The new value is read in whatever language
      // the field was last set to.
      return !oldAo_centre_entf.Equals(hotelEntry.Fields["ao_centre_entf"].Value);
    }

    /// <summary>
    /// Syncs the image sublist with the feed URLs, keyed by file name. Null images change nothing,
    /// and an empty array deletes every image entry. A new name is downloaded into a new entry, and
    /// a known name is downloaded only when its file is missing on disk. Existing names that no
    /// incoming URL contains are deleted.
    /// </summary>
    private bool SetImageList(Obj listobj, string[] images)
    {
      bool changed = false;
      if (images != null)
      {
        var listSet = new ObjectSet();
        listSet.Load(listobj.Id);

        var dicImageKeys = new Dictionary<string, int>();
        if (images.Length > 0)
        {
          //Get the existing images
          var ttlRows = 0;
          var table = listSet.GetGridData(0, 1000, "", "", ref ttlRows, "");

          // Existing names are collected only when the grid returns more than one row.
          if (table.Rows.Count > 1)
          {
            foreach (DataRow row in table.Rows)
            {
              var img = row["Imageao_images_img"].ToString();
              // Rows whose image value is "Bild", empty or a repeated name are skipped. The first
              // row for each name keeps its id.
              if (img != "Bild" && !string.IsNullOrEmpty(img) && !dicImageKeys.ContainsKey(img))
              {
                dicImageKeys.Add(img, int.Parse(row["ID"].ToString()));
              }
            }
          }

          foreach (var imageUrl in images)
          {
            try
            {
              // The file name is the last segment of the URL path. A URL whose path is
              // "/media/pic.jpg" gives Name "pic.jpg".
              var dataUrl = new Uri(imageUrl);
              var imageNode = new FileInfo(dataUrl.LocalPath);

              bool updated = false;
              Container container = new Container();
              // The "webpath" setting is the disk root, and the image field's Templatepath is
              // appended to form the target folder.
              var domainRoot = Utility.GetSettingValue("webpath");

              if (!dicImageKeys.ContainsKey(imageNode.Name))
              {
                //check empty
                if (!string.IsNullOrEmpty(imageNode.Name))
                {
                  container = listSet.AddEntry();
                  container.Images["ao_images_img"].FileName = imageNode.Name;
                  // The file is saved as root\Templatepath\name. DownloadImage normalizes the
                  // doubled or mixed slashes this can produce.
                  DownloadImage(imageUrl, string.Format("{0}\\{1}\\{2}", domainRoot, container.Images["ao_images_img"].Properties["Templatepath"].Value, imageNode.Name));
                  updated = true;
                }
              }
              else
              {
                container = new Container(dicImageKeys[imageNode.Name]);
                container.Images["ao_images_img"].FileName = imageNode.Name;
                // For known names the file is fetched only when it is absent on disk, so a remote
                // image that changed under the same name is not fetched again.
                updated = UpdateImage(
                    imageUrl,
                    string.Format("{0}\\{1}", domainRoot, container.Images["ao_images_img"].Properties["Templatepath"].Value),
                    imageNode.Name);
              }

              // ProcessImage and the status change run only for new or newly downloaded files.
              if (updated)
              {
                container.Images["ao_images_img"].ProcessImage();
                Utility.ChangeAllStatusToModified(container.Images["ao_images_img"]);
              }

              changed |= updated;
            }
            catch (Exception e)
            {
              this.log.Add(e.Message);
              WriteMessageDebug(
                  string.Format("SetImageList '{0}', error: {1}", imageUrl, e.Message));
            }
          }

          foreach (var kvp in dicImageKeys)
          {
            // An existing name is kept when some incoming URL contains it after its first
            // character; otherwise its entry is deleted.
            if (images.FirstOrDefault(i => i.IndexOf(kvp.Key) > 0) == null)
            {
              var removeEntry =
                  new Obj(dicImageKeys[kvp.Key]);
              Debug.WriteLine("delete image: " + kvp.Key);
              removeEntry.Delete();
              changed = true;
            }
          }
        }
        else
        {
          foreach (Obj e in listSet.Containers)
          {
            e.Delete();
            changed = true;
          }
        }
      }

      if (changed)
        Utility.ChangeAllStatusToModified(listobj);

      return changed;
    }

    /// <summary>
    /// Syncs the meeting-room sublist. Null or empty rooms change nothing, so existing rooms stay.
    /// The first room's id chooses the key for the whole batch: positive ids match on ao_to_id, and
    /// otherwise rooms match by name. The XML source sets id 0, so its rooms match by name. Rooms
    /// without a match are added, and keyed entries missing from the batch are deleted.
    /// </summary>
    private bool SetConferenceRoomList(Obj listObj, models.MeetingRoom[] rooms)
    {
      bool changed = false;

      if (rooms != null && rooms.Length >= 1)
      {
        var listSet = new ObjectSet();
        listSet.Load(listObj.Id);

        if (rooms[0].id > 0)
        {
          // Rooms whose ao_to_id is not an integer are not keyed, so they are neither matched nor
          // deleted here.
          var dicRoomKeys = this.BuildKeyList(listSet, "fieldao_to_id", "ID");

          foreach (var room in rooms)
          {
            var container = dicRoomKeys.ContainsKey(room.id)
                ? new Container(dicRoomKeys[room.id])
                : listSet.AddEntry();

            if (SetConferenceRoom(container, room))
            {
              changed = true;
              Utility.ChangeAllStatusToModified(container);
            }
          }

          //remove
          foreach (var kvp in dicRoomKeys)
          {
            if (rooms.FirstOrDefault(h => h.id == kvp.Key) == null)
            {
              var removeEntry =
                  new Obj(dicRoomKeys[kvp.Key]);
              Debug.WriteLine("delete room ID: " + kvp.Key);
              removeEntry.Delete();
              changed = true;
            }
          }
        }
        else
        {
          // Rows whose "row" column is "-1" are left out of the name keys.
          var dicRoomKeys = this.BuildKeyListString(listSet, "fieldao_to_name", "ID");

          //Compare without id
          foreach (var room in rooms)
          {
            try
            {
              var container = dicRoomKeys.ContainsKey(room.name)
                  ? new Container(dicRoomKeys[room.name])
                  : listSet.AddEntry();

              if (SetConferenceRoom(container, room))
              {
                changed = true;
                Utility.ChangeAllStatusToModified(container);
              }
            }
            catch (Exception)
            {

            }
          }

          //remove
          foreach (var kvp in dicRoomKeys)
          {
            if (rooms.FirstOrDefault(h => h.name == kvp.Key) == null)
            {
              var removeEntry =
                new Obj(dicRoomKeys[kvp.Key]);
              Debug.WriteLine("delete room ID: " + kvp.Key);
              removeEntry.Delete();
              changed = true;
            }
          }
        }

        if (changed)
          Utility.ChangeAllStatusToModified(listObj);
      }

      return changed;
    }

    /// <summary>
    /// Copies mapped room properties, compared as strings with the stored value, and fetches the
    /// room image when its file is not yet on disk. Returns true when a field or the image changed.
    /// Errors are logged, and the changes made before the error still count.
    /// </summary>
    private bool SetConferenceRoom(Obj entry, models.MeetingRoom room)
    {
      bool changed = false;
      try
      {
        var reader = new ObjectReader<models.MeetingRoom>(room);

        foreach (var kvp in this.mapperRoom)
        {
          if (!string.IsNullOrEmpty(kvp.Value.XmlInNode))
          {
            var property = kvp.Value.XmlInNode.Substring(prefixRoom.Length);

            try
            {
              // Null values are skipped. Any value that differs is written and counts as a change.
              if (reader.Get(property) != null &&
                  reader.Get(property) != entry.Objects[kvp.Value.XmlInNode].Properties["Value"].Value)
              {
                entry.Objects[kvp.Value.XmlInNode].Properties["Value"].Value = reader.Get(property);

                changed = true;
              }
            }
            catch (Exception e)
            {
              WriteMessageDebug(
                  string.Format("SetConferenceRoom entry '{0}', field '{1}', {2}", entry.Id, property, e.Message));
            }
          }
        }

        if (!string.IsNullOrEmpty(room.image))
        {
          try
          {
            var dataUrl = new Uri(room.image);
            var remoteFileInfo = new FileInfo(dataUrl.LocalPath);

            // The file name is set on each call, but only a new download counts as a change.
            entry.Images["ao_to_image"].FileName = remoteFileInfo.Name;
            var domainRoot = Utility.GetSettingValue("webpath");
            if (UpdateImage(room.image,
                string.Format("{0}\\{1}", domainRoot, entry.Images["ao_to_image"].Properties["Templatepath"].Value), remoteFileInfo.Name))
            {
              changed = true;
              Utility.ChangeAllStatusToModified(entry.Images["ao_to_image"]);
            }
          }
          catch (Exception e)
          {
            WriteMessageDebug(
                  string.Format("SetConferenceRoom Image '{0}', Error '{1}'", entry.Id, e.Message));
          }
        }
      }
      catch (Exception e)
      {
        this.log.Add(e.Message);
        WriteMessageDebug(
                  string.Format("SetConferenceRoom Error '{0}'", e.Message));
      }

      return changed;
    }

    /// <summary>
    /// Only entries of type "hotel" with at least one image are imported. A null typ is invalid.
    /// </summary>
    private bool CheckValidHotel(models.Hotel hotel)
    {
      return string.Equals(hotel.typ, "hotel", StringComparison.InvariantCultureIgnoreCase) && hotel.images != null && hotel.images.Length > 0;
    }

    #region Json helper
    /// <summary>
    /// Reads text from a URL starting with "http", matched case-insensitively and decoded as UTF-8,
    /// or from an existing local file. Any other input, or any error, returns "", and the error
    /// message is kept in log.
    /// </summary>
    public string GetJSON(string url)
    {
      try
      {
        if (url.StartsWith("http", StringComparison.OrdinalIgnoreCase))
        {
          _webClient = new System.Net.WebClient();
          _webClient.Encoding = System.Text.Encoding.UTF8;
          return _webClient.DownloadString(new Uri(url));
        }
        else if (System.IO.File.Exists(url))
          return System.IO.File.ReadAllText(url);
      }
      catch (Exception e)
      {
        this.log.Add(e.Message);
      }

      return "";
    }

    /// <summary>
    /// Returns null when deserialization throws, which makes ImportHotelFromWebService skip the
    /// import.
    /// </summary>
    public models.Hotel[] ParseJSON(string str)
    {
      try
      {
        models.Hotel[] results =
          Newtonsoft.Json.JsonConvert.DeserializeObject<models.Hotel[]>(str);
        return results;
      }
      catch (Exception e)
      {
        this.log.Add(e.Message);
      }

      return null;
    }

    #endregion

    /// <summary>
    /// Errors only reach debug output, and callers still treat the image as updated.
    /// </summary>
    private void DownloadImage(string url, string destPath)
    {
      try
      {
        // Forward slashes become backslashes, then doubled backslashes are collapsed twice.
        // "C:\web\/img//a.jpg" becomes "C:\web\\img\\a.jpg" and then "C:\web\img\a.jpg".
        destPath = destPath.Replace(@"/", @"\").Replace(@"\\", @"\").Replace(@"\\", @"\");
        var wc = new System.Net.WebClient();
        wc.DownloadFile(new Uri(url), destPath);
      }
      catch (Exception err)
      {
        Debug.Write(err.Message);
      }
    }

    /// <summary>
    /// Maps the integer values of keyField to the entry ids in idField, using the rows from a
    /// single GetGridData call. Rows whose key is not an integer are skipped, and a repeated key
    /// keeps its first id. A row with "fieldao_id" = "1234" and ID = 88 gives 1234 → 88.
    /// </summary>
    private Dictionary<int, int> BuildKeyList(
        ObjectSet list, string keyField, string idField)
    {
      int ttlRows = 0;
      var table = list.GetGridData(0, 1000, "", "", ref ttlRows, "");
      var dic = new Dictionary<int, int>();

      foreach (DataRow row in table.Rows)
      {
        var key = row[keyField].ToString();
        var keyInt = 0;
        if (int.TryParse(key, out keyInt))
        {
          var keyId = int.Parse(row[idField].ToString());
          if (!dic.ContainsKey(keyInt))
          {
            dic.Add(keyInt, keyId);
          }
        }
      }

      return dic;
    }

    /// <summary>
    /// The string version, used for room names. An empty name is keyed like any other, and a
    /// repeated name keeps its first id.
    /// </summary>
    private Dictionary<string, int> BuildKeyListString(
        ObjectSet list, string keyField, string idField)
    {
      int ttlRows = 0;
      var table = list.GetGridData(0, 1000, "", "", ref ttlRows, "");
      var dic = new Dictionary<string, int>();

      foreach (DataRow row in table.Rows)
      {
        if (row["row"].ToString() != "-1")
        {
          var key = row[keyField].ToString();
          var keyId = int.Parse(row[idField].ToString());
          if (!dic.ContainsKey(key))
          {
            dic.Add(key, keyId);
          }
        }
      }

      return dic;
    }

    /// <summary>
    /// Returns true only when the file was missing and a download was started. An existing file is
    /// left untouched.
    /// </summary>
    private bool UpdateImage(string url, string destFolder, string filename)
    {
      bool changed = false;
      var filePath = Path.Combine(destFolder, filename);
      if (!System.IO.File.Exists(filePath))
      {
        //new image
        DownloadImage(url, filePath);
        changed = true;
      }

      return changed;
    }

    #region XML helper for mice-access
    /// <summary>
    /// Builds hotels from the XML service. It loads the cached or refreshed cities, keeps those
    /// within _distanceFromDefinedCity of the centre, and loads the places in those cities. It then
    /// fetches hotels, chains, descriptions, conference rooms, images and videos for those city
    /// ids. Each visible hotel is assembled from these lists by hotel id. With no city in range, an
    /// empty array is returned and ImportData clears the list.
    /// </summary>
    public models.Hotel[] GetAllDataFromXmlWebService()
    {
      //get all data
      List<models.Hotel> allHotels = new List<models.Hotel>();
      var cityCenter = new Coordinates(this._latitudeCityCenter, this._longitudeCityCenter);

      var cityList = this.CheckAndLoadXmlCity();

      //load cities which have the distance less than a defined value
      var filterCityIds = LoadCitiesInRange(cityList, cityCenter, this._distanceFromDefinedCity);

      var placeList = this.CheckAndLoadXmlPlace(filterCityIds);

      if (!string.IsNullOrEmpty(filterCityIds))
      {
        // The comma-separated ids of the selected cities are stored on the settings object.
        this.settingCont.Fields["mice-access_city_ids"].Value = filterCityIds;

        //get hotel list
        var hotelList = new models.XmlHotelList();
        this.GetAllEntriesFromXmlWebService<models.XmlHotelList, models.XmlHotel>(string.Format("/groups/hotels/?city_ids={0}", filterCityIds), hotelList);

        //get chain
        var chainIds = string.Join(",", hotelList.Result.Select(item => item.chainid).ToArray());
        var chainList = new models.XmlChainList();
        this.GetAllEntriesFromXmlWebService<models.XmlChainList, models.XmlChain>(string.Format("/groups/chains/?chain_ids={0}", chainIds), chainList);

        //get hotel description
        var hotelDescriptionList = new models.XmlHotelDescriptionList();
        this.GetAllEntriesFromXmlWebService<models.XmlHotelDescriptionList, models.XmlHotelDescription>(string.Format("/groups/hotel_descriptions/?city_ids={0}", filterCityIds), hotelDescriptionList);

        //get hotel conference room 
        var hotelConferenceRoomList = new models.XmlHotelConferenceroomList();
        this.GetAllEntriesFromXmlWebService<models.XmlHotelConferenceroomList, models.XmlHotelConferenceroom>(string.Format("/groups/hotel_conferencerooms/?city_ids={0}", filterCityIds), hotelConferenceRoomList);

        //get hotel image
        var hotelImageList = new models.XmlHotelImageList();
        this.GetAllEntriesFromXmlWebService<models.XmlHotelImageList, models.XmlHotelImage>(string.Format("/groups/hotel_images/?city_ids={0}", filterCityIds), hotelImageList);

        //get hotel video
        var hotelVideoList = new models.XmlHotelVideoList();
        this.GetAllEntriesFromXmlWebService<models.XmlHotelVideoList, models.XmlHotelVideo>(string.Format("/groups/hotel_videos/?city_ids={0}", filterCityIds), hotelVideoList);

        foreach (var xmlHotel in hotelList.Result)
        {
          // Only hotels whose visible flag is "1" are mapped.
          if (xmlHotel.visible.Equals("1", StringComparison.OrdinalIgnoreCase))
          {
            try
            {
              models.Hotel hotel = new models.Hotel();
              hotel.typ = "hotel";
              hotel.id = xmlHotel.hotel_id;
              hotel.name = xmlHotel.name;
              hotel.strasse = xmlHotel.address_street;
              hotel.plz = xmlHotel.address_zipcode;
              // The German city record supplies ort. Without one, the hotel's address_area is
              // used.
              var xmlCity = cityList.Result.FirstOrDefault(c => c.city_id.ToString().Equals(xmlHotel.address_cityid) && c.language.Equals("de_DE", StringComparison.OrdinalIgnoreCase));
              hotel.ort = xmlCity != null ? xmlCity.name : xmlHotel.address_area;
              var xmlChain = chainList.Result.FirstOrDefault(c => c.chain_id.ToString().Equals(xmlHotel.chainid) && c.language.Equals("de_DE", StringComparison.OrdinalIgnoreCase));
              if (xmlChain != null)
              {
                hotel.gruppe = xmlChain.name;
              }

              float latitude = 0;
              float longitude = 0;
              Coordinates hotelCoordinates = null;
              // The invariant culture lets "48.137" parse whatever the server culture is.
              // Distances and places are filled only when both values parse.
              if (float.TryParse(xmlHotel.geodata_latitude, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out latitude) &&
                  float.TryParse(xmlHotel.geodata_longitude, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out longitude))
              {
                hotelCoordinates = new Coordinates(latitude, longitude);
                hotel.latitude = latitude;
                hotel.longitude = longitude;
                hotel.centre_entf = Math.Round(cityCenter.DistanceTo(hotelCoordinates), 1).ToString();
              }

              hotel.sterne = xmlHotel.category;

              int roomCount = 0;
              int.TryParse(xmlHotel.count_rooms, out roomCount);
              hotel.zimmer_anzahl = roomCount;

              int conferenceRoomCount = 0;
              int.TryParse(xmlHotel.count_conferencerooms, out conferenceRoomCount);
              hotel.tagungsraum_anzahl = conferenceRoomCount;

              // Each place lookup returns an empty name when nothing matches, and then the name
              // and distance stay unset.
              if (hotelCoordinates != null)
              {
                var cityPlace = this.GetPlace(placeList.Result, CityPlaceType.fair, hotelCoordinates);
                if (!string.IsNullOrEmpty(cityPlace.Name))
                {
                  hotel.messe_name = cityPlace.Name;
                  hotel.messe_entf = Convert.ToSingle(Math.Round(cityPlace.DistanceTo, 1));
                }

                cityPlace = this.GetPlace(placeList.Result, CityPlaceType.airport, hotelCoordinates);
                if (!string.IsNullOrEmpty(cityPlace.Name))
                {
                  hotel.flughafen_name = cityPlace.Name;
                  hotel.flughafen_entf = Convert.ToSingle(Math.Round(cityPlace.DistanceTo, 1));
                }

                cityPlace = this.GetPlace(placeList.Result, CityPlaceType.railstation, hotelCoordinates);
                if (!string.IsNullOrEmpty(cityPlace.Name))
                {
                  hotel.bhf_name = cityPlace.Name;
                  hotel.bhf_entf = Convert.ToSingle(Math.Round(cityPlace.DistanceTo, 1));
                }
              }

              //hotel description
              var xmlHotelDescription = hotelDescriptionList.Result.FirstOrDefault(d => d.hotelid.Equals(xmlHotel.hotel_id) && d.language.Equals("de_DE", StringComparison.OrdinalIgnoreCase) && d.type.Equals("general", StringComparison.OrdinalIgnoreCase));
              if (xmlHotelDescription != null)
              {
                hotel.beschreibung_de = xmlHotelDescription.content;
              }
              xmlHotelDescription = hotelDescriptionList.Result.FirstOrDefault(d => d.hotelid.Equals(xmlHotel.hotel_id) && d.language.Equals("en_US", StringComparison.OrdinalIgnoreCase) && d.type.Equals("general", StringComparison.OrdinalIgnoreCase));
              if (xmlHotelDescription != null)
              {
                hotel.beschreibung_en = xmlHotelDescription.content;
              }

              xmlHotelDescription = hotelDescriptionList.Result.FirstOrDefault(d => d.hotelid.Equals(xmlHotel.hotel_id) && d.language.Equals("de_DE", StringComparison.OrdinalIgnoreCase) && d.type.Equals("conference", StringComparison.OrdinalIgnoreCase));
              if (xmlHotelDescription != null)
              {
                hotel.conferenceroomdescription_de = xmlHotelDescription.content;
              }

              xmlHotelDescription = hotelDescriptionList.Result.FirstOrDefault(d => d.hotelid.Equals(xmlHotel.hotel_id) && d.language.Equals("en_US", StringComparison.OrdinalIgnoreCase) && d.type.Equals("conference", StringComparison.OrdinalIgnoreCase));
              if (xmlHotelDescription != null)
              {
                hotel.conferenceroomdescription_en = xmlHotelDescription.content;
              }

              //conference rooms
              var meetingRooms = new List<models.MeetingRoom>();

              var hotelConferenceRooms = hotelConferenceRoomList.Result.Where(r => r.hotelid.Equals(xmlHotel.hotel_id)).ToList();
              foreach (var confereceRoom in hotelConferenceRooms)
              {
                try
                {
                  Single squareMeter = 0;
                  Single.TryParse(confereceRoom.squaremeter, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out squareMeter);

                  // id 0 makes SetConferenceRoomList match these rooms by name. An unparsable
                  // square-metre value stays 0.
                  var room = new models.MeetingRoom
                  {
                    id = 0,
                    name = confereceRoom.name,
                    raumgroesse = squareMeter,
                    paxblock = confereceRoom.Quantity.block,
                    paxuform = confereceRoom.Quantity.u,
                    paxparlament = confereceRoom.Quantity.parliamentary,
                    paxstuhlreihen = confereceRoom.Quantity.theater,
                    paxbankett = confereceRoom.Quantity.banquet,
                    paxcabaret = confereceRoom.Quantity.cabaret,
                  };
                  meetingRooms.Add(room);
                }
                catch (Exception exp)
                {
                  WriteMessageDebug(string.Format("Create room '{0}' for hotel '{1}' error: {2}", confereceRoom.name, confereceRoom.hotelid, exp.Message));
                }
              }
              hotel.tagungsraeume = meetingRooms.ToArray();
              // When the reported room count is 0 or unparsable, the number of mapped rooms is
              // used instead.
              if (hotel.tagungsraum_anzahl == 0)
              {
                if (hotel.tagungsraeume != null)
                {
                  hotel.tagungsraum_anzahl = hotel.tagungsraeume.Length;
                }
              }

              //images
              hotel.images = hotelImageList.Result
                            .Where(i => i.hotelid.Equals(xmlHotel.hotel_id))
                            .Select(item => item.image_url).ToArray();

              //video
              var xmlHotelVideo = hotelVideoList.Result.FirstOrDefault(i => i.hotelid.Equals(xmlHotel.hotel_id));
              if (xmlHotelVideo != null)
              {
                hotel.video = xmlHotelVideo.video_url;
              }

              // Only hotels with at least one meeting room and either images or a video are
              // returned. CheckValidHotel later also requires images, so video-only hotels are
              // reported as invalid in ImportData.
              if (hotel.tagungsraeume != null && hotel.tagungsraeume.Length > 0 &&
                  ((hotel.images != null && hotel.images.Length > 0) || !string.IsNullOrEmpty(hotel.video)))
                allHotels.Add(hotel);
            }
            catch (Exception exp)
            {
              WriteMessageDebug(string.Format("GetAllDataFromXmlWebService map XMLHotel {0} error {1}", xmlHotel.hotel_id, exp.Message));
            }
          }
        }
      }

      return allHotels.ToArray();
    }

    /// <summary>
    /// Pages through the endpoint 1000 entries at a time, appending into list's Result when list is
    /// an XmlBaseList of TItem. With 2500 entries, requests use offsets 0, 1000 and 2000, and the
    /// retrieved count goes 1000, 2000, 2500, which ends the loop. A failed page is counted as
    /// 1000. If the first page fails, the total stays 0 and the loop stops after one request. The
    /// list passed in is returned.
    /// </summary>
    public TList GetAllEntriesFromXmlWebService<TList, TItem>(string path, TList list)
    {
      try
      {
        var allEntries = new models.XmlBaseList<TItem>();
        if (list != null && list is models.XmlBaseList<TItem>)
        {
          allEntries = list as models.XmlBaseList<TItem>;
        }

        if (allEntries.Result == null)
          allEntries.Result = new List<TItem>();

        // Guarantees a query string, so "&offset=" can be appended:
        // "/groups/cities/?languages=de_DE" becomes "/groups/cities/?languages=de_DE&offset=0".
        if (path.IndexOf("?", StringComparison.OrdinalIgnoreCase) < 0)
        {
          path += "?";
        }

        var totalEntries = 0;
        var retrievedEntries = 0;

        int offsetIndex = 0;
        int limit = 1000;
        do
        {
          var offset = offsetIndex * limit;

          var partialList = this.GetDataFromXmlWebService<TList>(
                string.Format("{0}&offset={1}", path, offset));

          if (partialList != null && partialList is models.XmlBaseList<TItem>)
          {
            var partialEntries = partialList as models.XmlBaseList<TItem>;
            // rows is the count in this page, and entries is the total the service reports, which
            // controls the loop.
            retrievedEntries += partialEntries.rows;
            totalEntries = partialEntries.entries;

            allEntries.Result.AddRange(partialEntries.Result);
          }
          else
          {
            retrievedEntries += limit;
          }

          offsetIndex++;
        } while (retrievedEntries < totalEntries);

        allEntries.rows = retrievedEntries;
        allEntries.entries = totalEntries;
      }
      catch (Exception e)
      {
        WriteMessageDebug(string.Format("GetAllEntriesFromXmlWebService {0}", e.Message));
      }

      return list;
    }

    /// <summary>
    /// Appends path to _rootUrl, sends the configured credentials, downloads UTF-8 text and
    /// deserializes it as T. Any failure, including invalid XML, is logged and returns default(T).
    /// </summary>
    private T GetDataFromXmlWebService<T>(string path)
    {
      try
      {
        var url = string.Format("{0}{1}", _rootUrl, path);
        WriteMessage(string.Format("GetDataFromXmlWebService {0}", url));
        _webClient = new System.Net.WebClient();
        _webClient.Credentials = this.CreateCredential(this._username, this._password);
        _webClient.Encoding = System.Text.Encoding.UTF8;
        var xml = _webClient.DownloadString(new Uri(url));
        return this.ConvertXml<T>(xml);
      }
      catch (Exception e)
      {
        WriteMessageDebug(string.Format("GetDataFromXmlWebService {0}, error: {1}", path, e.Message));
      }

      return default(T);
    }

    public T ConvertXml<T>(string xml)
    {
      var ser = new System.Xml.Serialization.XmlSerializer(typeof(T));
      using (System.IO.TextReader reader = new System.IO.StringReader(xml))
      {
        return (T)ser.Deserialize(reader);
      }
    }

    /// <summary>
    /// Returns default(T) when the file does not exist. The file is opened read-only with
    /// FileMode.Open.
    /// </summary>
    public T ConvertXml<T>(FileInfo fi)
    {
      if (fi.Exists)
      {
        var ser = new System.Xml.Serialization.XmlSerializer(typeof(T));
        using (var fs = new FileStream(fi.FullName, FileMode.Open))
        {
          return (T)ser.Deserialize(fs);
        }
      }

      return default(T);
    }

    /// <summary>
    /// Serializes to a memory stream and saves it through an XmlDocument. A null object is ignored,
    /// and errors go to DevLog, leaving any earlier file as it was.
    /// </summary>
    public void SerializeObject<T>(T serializableObject, string fileName)
    {
      if (serializableObject == null) { return; }

      try
      {
        var doc = new System.Xml.XmlDocument();
        var serializer = new System.Xml.Serialization.XmlSerializer(serializableObject.GetType());
        using (var stream = new System.IO.MemoryStream())
        {
          serializer.Serialize(stream, serializableObject);
          stream.Position = 0;
          doc.Load(stream);
          doc.Save(fileName);
          stream.Close();
        }
      }
      catch (Exception ex)
      {
        DevLog.Write("SerializeObject", ex.Message);
      }
    }

    private System.Net.NetworkCredential CreateCredential(string username, string password)
    {
      return new System.Net.NetworkCredential(username, password);
    }

    /// <summary>
    /// When the download is empty and no cache file exists, the empty list from the download is
    /// returned.
    /// </summary>
    private models.XmlCityList CheckAndLoadXmlCity()
    {
      var cityList = new models.XmlCityList();
      var filePath = System.IO.Path.Combine(xmlFolderPath, this._allCitiesXmlFilename);
      System.IO.FileInfo fileInfo = new System.IO.FileInfo(filePath);
      // The city cache is refreshed after 20 hours, while places refresh weekly. An empty download
      // leaves the cache untouched and the cached file is used instead.
      if (!fileInfo.Exists || System.DateTime.Now.Subtract(fileInfo.LastWriteTime).TotalMinutes >= 20 * 60)
      {
        cityList = this.GetAllEntriesFromXmlWebService<models.XmlCityList, models.XmlCity>("/groups/cities/?languages=de_DE", cityList);
        if (cityList.Result != null && cityList.Result.Count > 0)
          this.SerializeObject<models.XmlCityList>(cityList, fileInfo.FullName);
        else if (fileInfo.Exists)
          cityList = this.ConvertXml<models.XmlCityList>(fileInfo);
      }
      else
      {
        cityList = this.ConvertXml<models.XmlCityList>(fileInfo);
      }

      return cityList;
    }

    /// <summary>
    /// Joins the ids of active cities (status "1") that have both coordinates and lie within
    /// distanceToRoot kilometres of the centre. Cities 12 and 47 in range give "12,47". No match
    /// gives "", which stops the hotel queries.
    /// </summary>
    private string LoadCitiesInRange(models.XmlCityList cityList, Coordinates rootCoordinates, int distanceToRoot)
    {
      var filterCityIds = new System.Text.StringBuilder();
      for (int i = 0; i < cityList.Result.Count; i++)
      {
        var city = cityList.Result[i];
        if (city.status.Equals("1", StringComparison.OrdinalIgnoreCase) && city.geodata_latitude != null && city.geodata_longitude != null)
        {
          var cityCoordinates = new Coordinates(city.geodata_latitude.Value, city.geodata_longitude.Value);
          if (cityCoordinates.DistanceTo(rootCoordinates, UnitOfLength.Kilometers) <= distanceToRoot)
          {
            if(filterCityIds.Length == 0) 
            {
              filterCityIds.AppendFormat("{0}", city.city_id);
            }
            else
            {
              filterCityIds.AppendFormat(",{0}", city.city_id);
            }
          }
        }
      }

      return filterCityIds.ToString();
    }

    /// <summary>
    /// Refreshes the place cache when it is missing or at least seven days old, falling back to the
    /// cached file when the download is empty.
    /// </summary>
    private models.XmlPlaceList CheckAndLoadXmlPlace(string filterCities)
    {
      var placeList = new models.XmlPlaceList();
      var filePath = System.IO.Path.Combine(xmlFolderPath, this._allPlacesXmlFilename);
      System.IO.FileInfo fileInfo = new System.IO.FileInfo(filePath);
      if (!fileInfo.Exists || System.DateTime.Now.Subtract(fileInfo.LastWriteTime).TotalHours >= 7 * 24)
      {
        placeList = this.GetAllEntriesFromXmlWebService<models.XmlPlaceList, models.XmlPlace>("/groups/places/?languages=de_DE", placeList);
        if (placeList.Result != null && placeList.Result.Count > 0)
          this.SerializeObject(placeList, fileInfo.FullName);
        else if (fileInfo.Exists)
          placeList = this.ConvertXml<models.XmlPlaceList>(fileInfo);
      }
      else
      {
        placeList = this.ConvertXml<models.XmlPlaceList>(fileInfo);
      }

      // Keeps only active places (status "1") whose cityid is one of the selected ids, compared as
      // strings, and resets the counts to match.
      if (!string.IsNullOrEmpty(filterCities))
      {
        var cities = filterCities.Split(",".ToCharArray());
        var filterList = placeList.Result.Where(p => p.status.Equals("1") && cities.Contains(p.cityid)).ToList();
        placeList.Result = filterList;
        placeList.rows = filterList.Count;
        placeList.entries = filterList.Count;
      }

      return placeList;
    }

    /// <summary>
    /// Finds the nearest place of a kind. Stations are chosen by a name containing "hbf", and other
    /// kinds by a type equal to the enum name. Places lacking coordinates are ignored. With
    /// airports at 12.4 and 8.1 km, the one at 8.1 km is returned. With no candidates, Name stays
    /// unset.
    /// </summary>
    private CityPlace GetPlace(List<models.XmlPlace> placeList, CityPlaceType placeType, Coordinates rootCoordinates)
    {
      var cityPlace = new CityPlace();

      if (placeList != null)
      {
        //find all items in list
        var items = new List<models.XmlPlace>();
        if (placeType == CityPlaceType.railstation)
        {
          items = placeList.Where(p => p.name.IndexOf("hbf", StringComparison.OrdinalIgnoreCase) >= 0).ToList();
        }
        else
        {
          items = placeList.Where(p => p.type.Equals(placeType.ToString(), StringComparison.OrdinalIgnoreCase)).ToList();
        }

        if (items.Count > 0)
        {
          var minDistance = double.MaxValue;

          foreach (var item in items)
          {
            if (item.geodata_latitude != null && item.geodata_longitude != null)
            {
              var itemCoordinates = new Coordinates(item.geodata_latitude.Value, item.geodata_longitude.Value);
              var distanceTo = itemCoordinates.DistanceTo(rootCoordinates, UnitOfLength.Kilometers);
              if (distanceTo < minDistance)
              {
                minDistance = distanceTo;
                cityPlace.Name = item.name;
                cityPlace.DistanceTo = distanceTo;
              }
            }
          }
        }
      }

      return cityPlace;
    }
    #endregion
  }
}
