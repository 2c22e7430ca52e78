/*
 * Registers the mapping profile with AutoMapper's static Mapper; call it once at startup before
 * any mapping.
 */
using AutoMapper;
using Renmenex.SurveyManagement.UI.AutoMapper.Profiles;

namespace Renmenex.SurveyManagement.UI.AutoMapper
{
    public class AutoMapperConfiguration
    {
        public static void Configure()
        {
            global::AutoMapper.Mapper.AddProfile(new CodeManagementMapperProfile());
        }
    }
}
