// A thin layer that keeps AutoMapper's old static API this project's code uses (Mapper.AddProfile, Map,
// DynamicMap and a Profile with an overridable Configure) and hands on to the served AutoMapper package, whose
// later versions dropped it. Map needs a configured map; DynamicMap creates the map on demand. A part that uses
// these names references this assembly instead of the AutoMapper package.
extern alias am;
using System;

namespace AutoMapper
{
    public class Profile
    {
        // Where a profile registers its maps.
        protected virtual void Configure() { }

        internal void RunConfigure() { Configure(); }
    }

    public static class Mapper
    {
        private static readonly object sync = new object();
        private static am::AutoMapper.IMapper strict;
        private static am::AutoMapper.IMapper dynamic;

        public static void AddProfile(Profile profile)
        {
            if (profile == null) throw new ArgumentNullException("profile");
            lock (sync)
            {
                profile.RunConfigure(); // registers its maps (this project's profile registers none)
                strict = null;
                dynamic = null;
            }
        }

        private static am::AutoMapper.IMapper Get(bool createMissing)
        {
            lock (sync)
            {
                am::AutoMapper.IMapper m = createMissing ? dynamic : strict;
                if (m != null) return m;
                m = new am::AutoMapper.MapperConfiguration(cfg => { cfg.CreateMissingTypeMaps = createMissing; }).CreateMapper();
                if (createMissing) dynamic = m; else strict = m;
                return m;
            }
        }

        public static object Map(object source, Type sourceType, Type destinationType)
        {
            return Get(false).Map(source, sourceType, destinationType);
        }

        public static object Map(object source, object destination, Type sourceType, Type destinationType)
        {
            return Get(false).Map(source, destination, sourceType, destinationType);
        }

        public static object DynamicMap(object source, Type sourceType, Type destinationType)
        {
            return Get(true).Map(source, sourceType, destinationType);
        }
    }
}
