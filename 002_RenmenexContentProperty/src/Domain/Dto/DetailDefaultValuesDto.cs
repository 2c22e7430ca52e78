/*
 * Holds a detail's default ids for type, origin, project, theme, dossier and tag, each paired with
 * a pending id, plus a meeting place and a delete flag.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class DetailDefaultValuesDto
    {
        public int Id { get; set; }
        public int DetailId { get; set; }

        /// <summary>
        /// Each pair keeps a current id and a pending id, and both read 0 when unset.
        /// </summary>
        public int TypeId { get; set; }
        public int TypePendingId { get; set; }

        public int OriginId { get; set; }
        public int OriginPendingId { get; set; }

        public int ProjectId { get; set; }
        public int ProjectPendingId { get; set; }

        public int ThemeId { get; set; }
        public int ThemePendingId { get; set; }

        public int DossierId { get; set; }
        public int DossierPendingId { get; set; }

        public int TagId { get; set; }
        public int TagPendingId { get; set; }

        public int MeetingPlaceId { get; set; }
        public bool IsPossibleToDelete { get; set;}
    }
}
