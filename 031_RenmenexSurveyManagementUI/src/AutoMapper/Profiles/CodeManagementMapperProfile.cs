/*
 * Mapping profile added by AutoMapperConfiguration; its Configure override defines no maps.
 */
using AutoMapper;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.UI.DTO;

namespace Renmenex.SurveyManagement.UI.AutoMapper.Profiles
{
    public class CodeManagementMapperProfile : global::AutoMapper.Profile
    {
        protected override void Configure()
        {
        }
    }
}
