/*
 * Extension methods that map any object or collection through AutoMapper's static Mapper, using
 * the source's runtime type. They throw ArgumentNullException on a null source.
 */
using System;
using System.Collections.Generic;
using AutoMapper;

namespace Renmenex.SurveyManagement.UI.AutoMapper
{
    public static class AutoMapperExtensions
    {
        /// <summary>
        /// Any IEnumerable source, including a string, binds to this overload instead of the object
        /// one, because that conversion is more specific. The result is cast to
        /// List&lt;TResult&gt;.
        /// </summary>
        public static List<TResult> MapTo<TResult>(this System.Collections.IEnumerable self)
        {
            if (self == null) throw new ArgumentNullException();

            return (List<TResult>)global::AutoMapper.Mapper.Map(self, self.GetType(), typeof(List<TResult>));
        }

        public static TResult MapTo<TResult>(this object self)
        {
            if (self == null) throw new ArgumentNullException();

            return (TResult)global::AutoMapper.Mapper.Map(self, self.GetType(), typeof(TResult));
        }

        /// <summary>
        /// Copies the source's properties onto the existing value and returns the mapped instance.
        /// </summary>
        public static TResult MapPropertiesToInstance<TResult>(this object self, TResult value)
        {
            if (self == null) throw new ArgumentNullException();

            return (TResult)global::AutoMapper.Mapper.Map(self, value, self.GetType(), typeof(TResult));
        }

        /// <summary>
        /// DynamicMap builds the type map when it is needed, so the pair need not be registered in
        /// a profile.
        /// </summary>
        public static TResult DynamicMapTo<TResult>(this object self)
        {
            if (self == null) throw new ArgumentNullException();

            return (TResult)global::AutoMapper.Mapper.DynamicMap(self, self.GetType(), typeof(TResult));
        }
    }
}
