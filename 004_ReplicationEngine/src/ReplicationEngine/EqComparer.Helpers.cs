/*
 * The two helpers EqComparer names and no file held: the line-ending and null
 * characters it normalizes strings with, and the reading of a spatial value's text (WKT such as
 * "POINT (1 2)" or "LINESTRING (0 0, 1 1)") into its numbers, in order, as x,y pairs.
 */
using System.Text.RegularExpressions;

namespace ReplicationEngine;

internal static class Constants
{
    public const string CRLF = "\r\n";
    public const string LF = "\n";
    public const string NullChar = "\0";
}

internal static partial class SqlHelper
{
    [GeneratedRegex(@"[-+]?(\d+(\.\d*)?|\.\d+)([eE][-+]?\d+)?")]
    private static partial Regex NumberPattern();

    /// <summary>
    /// The numbers of a spatial value's text, in the order they stand.
    /// </summary>
    public static string[] SpatialExtractCoordinates(string text) =>
        text == null ? [] : NumberPattern().Matches(text).Select(static match => match.Value).ToArray();
}
