using System;
using System.Collections.Generic;
using System.Linq;

namespace ExtensionUtils
{
    public static class extensionUtils
    {

        /// <summary>
        /// Extension on DataColumn; true only when DataType is exactly one of the eleven listed CLR
        /// numeric types, so char, bool, string and nullable wrappers count as non-numeric.
        /// </summary>
        public static bool isNumeric(this System.Data.DataColumn dc)
        {
            List<Type> intTypes = new List<Type>();
            intTypes.Add(typeof(byte));
            intTypes.Add(typeof(decimal));
            intTypes.Add(typeof(double));
            intTypes.Add(typeof(Int16));
            intTypes.Add(typeof(Int32));
            intTypes.Add(typeof(Int64));
            intTypes.Add(typeof(sbyte));
            intTypes.Add(typeof(Single));
            intTypes.Add(typeof(UInt16));
            intTypes.Add(typeof(UInt32));
            intTypes.Add(typeof(UInt64));

            // Compares Type by equality, so derived or wrapped types never match.
            bool output = intTypes.Contains(dc.DataType);

            return output;
        }
    }
}
