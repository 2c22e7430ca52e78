/*
 * Builds the XML-oriented metadata on a full property DTO from the fields of a save command, but
 * only when the intranet environment is running. The DTO is cleared first. Each field is then
 * routed by its key to a matching XmlContentHelper builder. The field's contents are fetched
 * through GetContents per content type and, for role-based keys, per role. Every builder writes
 * into the same fullPropertyDto, so output from successive fields accumulates in the order the
 * command lists them.
 */
using System.Linq;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Setting;
using Renmenex.ContentProperty.Domain.Xml;
using Renmenex.ContentProperty.Services.Dto;
using NLog;

namespace Renmenex.ContentProperty.Services
{
	public partial class ContentPropertyService : IContentPropertyService
	{
		// Simple logger setup
		private static Logger _logger = LogManager.GetCurrentClassLogger();

		/// <summary>
		/// Returns without touching the DTO outside the intranet environment or when the DTO is
		/// null; objContentPropertiesId is forwarded unchanged to most builders.
		/// </summary>
		private void MakeObjContentsForXml(ObjFullPropertyDto fullPropertyDto, SaveObjContentPropertiesCommand command, int objContentPropertiesId)
		{
			if (!SettingHelper.IsIntranetEnvironmentRunning()) return;
			if (fullPropertyDto == null) return;
			// Clearing happens before the empty-fields check, so a command with null or no Fields
			// still wipes previously built XML data instead of leaving it stale.
			XmlContentHelper.ClearData(fullPropertyDto);
			if (command.Fields == null || !command.Fields.Any()) return;
			foreach (FieldDto field in command.Fields)
			{
				// Keys not listed below have no default branch and are skipped silently.
				switch (field.FieldKey)
				{
					// Contacts and contact login groups are extracted and written separately, with
					// no role and no property id.
					case FieldKey.CoFi_RightsUserGroup:
						var fieldContentsDirectContact = GetContents(field, PropertyContentType.Contact);
						var fieldContentsDirectContactGroup = GetContents(field, PropertyContentType.ContactLoginGroup);
						XmlContentHelper.MakeObjAccessDataForXml(fullPropertyDto, command, fieldContentsDirectContact, PropertyContentType.Contact);
						XmlContentHelper.MakeObjAccessDataForXml(fullPropertyDto, command, fieldContentsDirectContactGroup, PropertyContentType.ContactLoginGroup);
						break;
					case FieldKey.CoFi_RightsUserGroupRoleBased:
					case FieldKey.CoFi_RightsUserContent:

						// get all available role types of current field
						if (field.Contents != null && field.Contents.Any())
						{
							// get all contents that have a role assigned
							var relatedRoleKeys = field.Contents.Where(c => c.Role != null).Select(r => r.Role.Value).Distinct().ToList();
							// One pass runs per distinct role, and contents without a role are
							// ignored in this branch. For example, contents with roles A, A, null
							// and B give two passes, A and B, each making two builder calls.
							relatedRoleKeys.ForEach(role =>
							{
								// get all contents for current role
								var fieldContentsDirectContactRoleBased = GetContents(field, PropertyContentType.Contact, role);
								var fieldContentsDirectContactGroupRoleBased = GetContents(field, PropertyContentType.ContactLoginGroup, role);
								XmlContentHelper.MakeObjAccessDataForXml(fullPropertyDto, command, fieldContentsDirectContactRoleBased, PropertyContentType.Contact, role);
								XmlContentHelper.MakeObjAccessDataForXml(fullPropertyDto, command, fieldContentsDirectContactGroupRoleBased, PropertyContentType.ContactLoginGroup, role);

							});
						}

						break;
					// Origin contents are split three ways, into origin, contact login and contact
					// login group, with one builder call for each.
					case FieldKey.CoFi_ContentOrigin:
						var fieldContentsOriginal = GetContents(field, PropertyContentType.Origin);
						var fieldContentsLogin = GetContents(field, PropertyContentType.ContactLogin);
						var fieldContentsLoginGroups = GetContents(field, PropertyContentType.ContactLoginGroup);
						XmlContentHelper.MakeOriginDataForXml(fullPropertyDto, command, PropertyContentType.Origin, fieldContentsOriginal, objContentPropertiesId);
						XmlContentHelper.MakeOriginDataForXml(fullPropertyDto, command, PropertyContentType.ContactLogin, fieldContentsLogin, objContentPropertiesId);
						XmlContentHelper.MakeOriginDataForXml(fullPropertyDto, command, PropertyContentType.ContactLoginGroup, fieldContentsLoginGroups, objContentPropertiesId);
						break;
					case FieldKey.CoFi_ContentType:
						// Single-kind keys call GetContents without a content type filter and hand
						// the result to their dedicated builder.
						var fieldContentsType = GetContents(field);
						XmlContentHelper.MakeTypeDataForXml(fullPropertyDto, command, fieldContentsType, objContentPropertiesId);
						break;
					case FieldKey.CoFi_ContentTheme:
						var fieldContentsTheme = GetContents(field);
						XmlContentHelper.MakeThemeDataForXml(fullPropertyDto, command, fieldContentsTheme, objContentPropertiesId);
						break;
					case FieldKey.CoFi_ContentTag:
						var fieldContentsTag = GetContents(field);
						XmlContentHelper.MakeTagDataForXml(fullPropertyDto, command, fieldContentsTag, objContentPropertiesId);
						break;
					case FieldKey.CoFi_ContentProject:
						var fieldContentsProject = GetContents(field);
						XmlContentHelper.MakeProjectDataForXml(fullPropertyDto, command, fieldContentsProject, objContentPropertiesId);
						break;
					case FieldKey.CoFi_ContentDossier:
						var fieldContentsDossier = GetContents(field);
						XmlContentHelper.MakeDossierDataForXml(fullPropertyDto, command, fieldContentsDossier, objContentPropertiesId);
						break;
					case FieldKey.CoFi_ContentMeetingPlace:
						var fieldContentsPlace = GetContents(field);
						XmlContentHelper.MakeMeetingPlaceDataForXml(fullPropertyDto, command, fieldContentsPlace, objContentPropertiesId);
						break;
					// Author and publisher repeat the contact and login group split, but each call
					// also carries the content type and the property id.
					case FieldKey.CoFi_Author:
						var fieldContentsAuthor = GetContents(field, PropertyContentType.Contact);
						var fieldContentsAuthorGroups = GetContents(field, PropertyContentType.ContactLoginGroup);
						XmlContentHelper.MakeAuthorDataForXml(fullPropertyDto, command, PropertyContentType.Contact, fieldContentsAuthor, objContentPropertiesId);
						XmlContentHelper.MakeAuthorDataForXml(fullPropertyDto, command, PropertyContentType.ContactLoginGroup, fieldContentsAuthorGroups, objContentPropertiesId);
						break;
					case FieldKey.CoFi_Publisher:
						var fieldContentsPublisher = GetContents(field, PropertyContentType.Contact);
						var fieldContentsPublisherLoginGroups = GetContents(field, PropertyContentType.ContactLoginGroup);
						XmlContentHelper.MakePublisherDataForXml(fullPropertyDto, command, PropertyContentType.Contact, fieldContentsPublisher, objContentPropertiesId);
						XmlContentHelper.MakePublisherDataForXml(fullPropertyDto, command, PropertyContentType.ContactLoginGroup, fieldContentsPublisherLoginGroups, objContentPropertiesId);
						break;
					// These three person keys share one builder and are handled identically here.
					// It is the only builder in this method that also receives the field itself.
					case FieldKey.CoFi_OptionalPerson:
					case FieldKey.CoFi_InvitedPerson:
					case FieldKey.CoFi_Responsible:
						var fieldContentsResponsible = GetContents(field, PropertyContentType.Contact);
						var fieldContentsResponsibleLoginGroups = GetContents(field, PropertyContentType.ContactLoginGroup);
						XmlContentHelper.MakeResponsiblePersonDataForXml(fullPropertyDto, command, PropertyContentType.Contact, fieldContentsResponsible, objContentPropertiesId, field);
						XmlContentHelper.MakeResponsiblePersonDataForXml(fullPropertyDto, command, PropertyContentType.ContactLoginGroup, fieldContentsResponsibleLoginGroups, objContentPropertiesId, field);
						break;
				}
			}
		}
	}
}
