/*
 * Checks the isNumeric extension on DataColumn: true for each built-in integer, floating-point and
 * decimal CLR type, and false for string, bool and char.
 */
using System;
using System.Data;
using ExtensionUtils;
using Xunit;

public class ExtensionUtilsTests
{
    [Theory]
    [InlineData(typeof(byte))]
    [InlineData(typeof(decimal))]
    [InlineData(typeof(double))]
    [InlineData(typeof(short))]
    [InlineData(typeof(int))]
    [InlineData(typeof(long))]
    [InlineData(typeof(sbyte))]
    [InlineData(typeof(float))]
    [InlineData(typeof(ushort))]
    [InlineData(typeof(uint))]
    [InlineData(typeof(ulong))]
    public void isNumeric_numericColumnTypes(Type t)
    {
        Assert.True(new DataColumn("c", t).isNumeric());
    }

    /// <summary>
    /// SqlInt32 holds an integer yet is expected to count as not numeric, so only the plain CLR
    /// numeric types pass.
    /// </summary>
    [Theory]
    [InlineData(typeof(string))]
    [InlineData(typeof(bool))]
    [InlineData(typeof(char))]
    [InlineData(typeof(System.Data.SqlTypes.SqlInt32))]
    public void isNumeric_otherTypesAreNot(Type t)
    {
        Assert.False(new DataColumn("c", t).isNumeric());
    }
}
