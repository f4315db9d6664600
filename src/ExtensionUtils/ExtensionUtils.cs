/*
 * Adds a DataColumn extension that reports whether the column's DataType is exactly one of eleven
 * built-in numeric types.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace ExtensionUtils
{
    public static class extensionUtils
    {

        public static bool isNumeric(this System.Data.DataColumn dc)
        {
            // The list is rebuilt on every call.
            List<Type> numericTypes = new List<Type>();
            numericTypes.Add(typeof(byte));
            numericTypes.Add(typeof(decimal));
            numericTypes.Add(typeof(double));
            numericTypes.Add(typeof(Int16));
            numericTypes.Add(typeof(Int32));
            numericTypes.Add(typeof(Int64));
            numericTypes.Add(typeof(sbyte));
            numericTypes.Add(typeof(Single));
            numericTypes.Add(typeof(UInt16));
            numericTypes.Add(typeof(UInt32));
            numericTypes.Add(typeof(UInt64));

            // Contains compares Type objects by equality, so only an exact match counts: any
            // unlisted DataType, such as string, gives false.
            bool output = numericTypes.Contains(dc.DataType);

            return output;
        }
    }
}
