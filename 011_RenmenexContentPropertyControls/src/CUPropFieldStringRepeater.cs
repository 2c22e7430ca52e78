/*
 * Supplies the strings that the inherited repeater binds for one field. GetDataSource parses the
 * FieldKey text into the Domain.FieldKey enum and picks the matching collection from the inherited
 * ContentProperties. The choices are the filter, theme, tag, project and dossier lists, their
 * pending variants, and the user group access list. It passes that collection, the inherited
 * SortExpressions and MaxItem to SortAndTakeItems.
 */
using Renmenex.ContentProperty.Render.Domain;
using System;
using System.Collections.Generic;
using Domain = Renmenex.ContentProperty.Render.Domain;

namespace Renmenex.ContentProperty.Controls
{
    public class CUPropFieldStringRepeater : BaseRepeaterControl<string>
    {
        public string SortDirection { get; set; }
        public override List<string> GetDataSource()
        {
            var prop = ContentProperties;
            if (!string.IsNullOrEmpty(FieldKey) && prop != null)
            {
                // Parsing ignores case, so the ToLower call changes nothing. Text that names no
                // enum member makes Enum.Parse throw an ArgumentException instead of reaching the
                // default branch.
                var fieldKey = (Domain.FieldKey)Enum.Parse(typeof(Domain.FieldKey), FieldKey.ToLower(), true);
                switch (fieldKey)
                {
                    case Domain.FieldKey.FachzeitschriftFilter:
                        return SortAndTakeItems(prop.Types, SortExpressions, MaxItem);

                    case Domain.FieldKey.FachzeitschriftFilterPending:
                        return SortAndTakeItems(prop.TypesPending, SortExpressions, MaxItem);

                    case Domain.FieldKey.Fachgebiet:
                        return SortAndTakeItems(prop.Themes, SortExpressions, MaxItem);

                    case Domain.FieldKey.FachgebietPending:
                        return SortAndTakeItems(prop.ThemesPending, SortExpressions, MaxItem);

                    case Domain.FieldKey.Region:
                        return SortAndTakeItems(prop.Tags, SortExpressions, MaxItem);

                    case Domain.FieldKey.RegionPending:
                        return SortAndTakeItems(prop.TagsPending, SortExpressions, MaxItem);

                    case Domain.FieldKey.Branche:
                        return SortAndTakeItems(prop.Projects, SortExpressions, MaxItem);

                    case Domain.FieldKey.BranchePending:
                        return SortAndTakeItems(prop.ProjectsPending, SortExpressions, MaxItem);

                    case Domain.FieldKey.PublikationDokSub:
                        return SortAndTakeItems(prop.Dossier, SortExpressions, MaxItem);

                    case Domain.FieldKey.PublikationDokSubPending:
                        return SortAndTakeItems(prop.DossierPending, SortExpressions, MaxItem);

                    case Domain.FieldKey.MitarbeiterGruppeZuBereichen:
                        return SortAndTakeItems(prop.UserGroupAccess, SortExpressions, MaxItem);

                    // Keys that are valid enum members but have no string list here give an empty
                    // repeater.
                    default:
                        return new List<string>();
                }
            }
            // An empty key or unresolved properties also gives an empty list, never null.
            return new List<string>();
        }
    }
}
