/*
 * Bundles the log lists from the Log domain into one tracking set: sessions, plus download, info,
 * load, search, view and flash-news view records of objects.
 */
using Renmenex.ContentProperty.Domain.Log;
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Services.Dto
{
    public class TrackingDataDto
    {
        public List<LogSession> ListSession { get; set; }
        public List<LogObjDownload> ListDownload { get; set; }
        public List<LogObjInfo> ListInfo { get; set; }
        public List<LogObjLoad> ListLoad { get; set; }
        public List<LogObjSearch> ListSearch { get; set; }
        public List<LogObjView> ListView { get; set; }
        public List<LogObjViewFlashNews> ListViewFlashNews { get; set; }
    }
}
