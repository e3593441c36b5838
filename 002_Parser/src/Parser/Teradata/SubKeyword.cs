/*
 * Sub-keywords that follow another keyword; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Sub-keywords.</summary>
    internal enum SubKeyword
    {
        Invalid,
        /// <summary>Stats usage sub-keyword.</summary>
        Statsusage,
        /// <summary>XML plan sub-keyword.</summary>
        Xmlplan
    }
}
