/*
 * Small parsing and string helpers used by the shop classes.
 */
using System;
using System.Collections.Generic;

namespace Renmenex.Shop
{
    public static class Helper
    {
        /// <summary>
        /// Returns null instead of throwing when the text is null, empty or not an integer, such as
        /// "12a".
        /// </summary>
        public static int? ParseNullableInt(string value)
        {
            int? returnValue = null;
            int convertedValue;

            if (int.TryParse(value, out convertedValue))
            {
                returnValue = convertedValue;
            }

            return returnValue;
        }

        /// <summary>
        /// Trims before truncating: null gives "", and ("ab cd", 3) gives "ab " with the cut-off
        /// space kept. A max below 2 throws ArgumentException.
        /// </summary>
        public static String ReduceTrim(String stringToReduce, int max)
        {
            if ( max < 2 )
                throw new ArgumentException("int max, must habe a value of 2 or bigger");

            String returnValue = (stringToReduce != null ? stringToReduce : "").Trim();

            return (returnValue.Length > max ? returnValue.Remove(max) : returnValue);
        }
    }
}
