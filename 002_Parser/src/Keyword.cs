/*
 * The words the T-SQL lookahead compares lowercased text with (TSqlSemanticLookahead.DataTypeNames).
 * As in TSqlKeywordTable, each spelling is derived from a name, never written out: the TokenId
 * member's name where the enum has one, else the field's own name, lowercased to match the
 * lowercased text the set is queried with.
 */
using Parser.TSQL.Base;

/// <summary>
/// Every field is a static readonly string computed once, when the class is first used. Because
/// each value comes from nameof, renaming a TokenId member or one of these fields changes the word
/// the lookahead matches, and no string literal has to be updated.
/// </summary>
internal static class Keyword
{
    /// <summary>
    /// nameof yields only the member's simple name, so nameof(TokenId.Cache) is "Cache" and this
    /// field holds "cache". ToLowerInvariant lowers with the invariant culture, so the result is
    /// the same on every machine, whatever its current culture.
    /// </summary>
    internal static readonly string Cache = nameof(TokenId.Cache).ToLowerInvariant();
    internal static readonly string Check = nameof(TokenId.Check).ToLowerInvariant();
    /// <summary>
    /// No TokenId member is used here, so nameof(Checks) names this field itself and "Checks"
    /// becomes "checks". The same self-reference gives Combine, Container, Enforce and every other
    /// field not taken from TokenId. Check, above, and Checks are therefore two separate words from
    /// two different sources.
    /// </summary>
    internal static readonly string Checks = nameof(Checks).ToLowerInvariant();
    internal static readonly string Codepage = nameof(TokenId.Codepage).ToLowerInvariant();
    internal static readonly string Combine = nameof(Combine).ToLowerInvariant();
    internal static readonly string Container = nameof(Container).ToLowerInvariant();
    internal static readonly string Custom = nameof(TokenId.Custom).ToLowerInvariant();
    internal static readonly string Datafiletype = nameof(TokenId.Datafiletype).ToLowerInvariant();
    internal static readonly string Datetime = nameof(TokenId.Datetime).ToLowerInvariant();
    internal static readonly string Enforce = nameof(Enforce).ToLowerInvariant();
    internal static readonly string Errorfile = nameof(TokenId.Errorfile).ToLowerInvariant();
    internal static readonly string Fieldquote = nameof(TokenId.Fieldquote).ToLowerInvariant();
    internal static readonly string Fieldterminator = nameof(TokenId.Fieldterminator).ToLowerInvariant();
    internal static readonly string File = nameof(TokenId.File).ToLowerInvariant();
    internal static readonly string Firstrow = nameof(TokenId.Firstrow).ToLowerInvariant();
    internal static readonly string Formatfile = nameof(TokenId.Formatfile).ToLowerInvariant();
    /// <summary>
    /// Formatfilesrc comes from its own field name, while Formatfile comes from TokenId. They are
    /// two distinct strings, "formatfilesrc" and "formatfile", so text matching one never matches
    /// the other.
    /// </summary>
    internal static readonly string Formatfilesrc = nameof(Formatfilesrc).ToLowerInvariant();
    internal static readonly string Headers = nameof(Headers).ToLowerInvariant();
    internal static readonly string Holdlock = nameof(TokenId.Holdlock).ToLowerInvariant();
    internal static readonly string Identity = nameof(TokenId.Identity).ToLowerInvariant();
    internal static readonly string Ignore = nameof(TokenId.Ignore).ToLowerInvariant();
    internal static readonly string Include = nameof(TokenId.Include).ToLowerInvariant();
    internal static readonly string Keep = nameof(TokenId.Keep).ToLowerInvariant();
    internal static readonly string Keepdefaults = nameof(TokenId.Keepdefaults).ToLowerInvariant();
    internal static readonly string Keepidentity = nameof(TokenId.Keepidentity).ToLowerInvariant();
    internal static readonly string Maxerrors = nameof(TokenId.Maxerrors).ToLowerInvariant();
    internal static readonly string Metadata = nameof(Metadata).ToLowerInvariant();
    internal static readonly string Mod = nameof(TokenId.Mod).ToLowerInvariant();
    internal static readonly string Multi = nameof(Multi).ToLowerInvariant();
    internal static readonly string Names = nameof(TokenId.Names).ToLowerInvariant();
    internal static readonly string Newid = nameof(Newid).ToLowerInvariant();
    internal static readonly string Nocache = nameof(Nocache).ToLowerInvariant();
    internal static readonly string Nocheck = nameof(TokenId.Nocheck).ToLowerInvariant();
    internal static readonly string Noexpand = nameof(TokenId.Noexpand).ToLowerInvariant();
    internal static readonly string Noheaders = nameof(Noheaders).ToLowerInvariant();
    internal static readonly string Nolock = nameof(TokenId.Nolock).ToLowerInvariant();
    internal static readonly string Norewrite = nameof(Norewrite).ToLowerInvariant();
    internal static readonly string Noseed = nameof(Noseed).ToLowerInvariant();
    internal static readonly string Noumulti = nameof(Noumulti).ToLowerInvariant();
    internal static readonly string Old = nameof(TokenId.Old).ToLowerInvariant();
    internal static readonly string Outer = nameof(TokenId.Outer).ToLowerInvariant();
    internal static readonly string Output = nameof(TokenId.Output).ToLowerInvariant();
    internal static readonly string Paglock = nameof(TokenId.Paglock).ToLowerInvariant();
    internal static readonly string Readcommitted = nameof(TokenId.Readcommitted).ToLowerInvariant();
    internal static readonly string Readpast = nameof(TokenId.Readpast).ToLowerInvariant();
    internal static readonly string Readuncommitted = nameof(TokenId.Readuncommitted).ToLowerInvariant();
    internal static readonly string Repeatableread = nameof(TokenId.Repeatableread).ToLowerInvariant();
    internal static readonly string Reserveseed = nameof(Reserveseed).ToLowerInvariant();
    internal static readonly string Rewrite = nameof(Rewrite).ToLowerInvariant();
    internal static readonly string Rowguid = nameof(Rowguid).ToLowerInvariant();
    internal static readonly string Rowlock = nameof(TokenId.Rowlock).ToLowerInvariant();
    internal static readonly string Rowterminator = nameof(TokenId.Rowterminator).ToLowerInvariant();
    internal static readonly string Serializable = nameof(TokenId.Serializable).ToLowerInvariant();
    internal static readonly string Snapshot = nameof(TokenId.Snapshot).ToLowerInvariant();
    internal static readonly string Spatial = nameof(TokenId.Spatial).ToLowerInvariant();
    internal static readonly string Statistics = nameof(TokenId.Statistics).ToLowerInvariant();
    internal static readonly string Tablock = nameof(TokenId.Tablock).ToLowerInvariant();
    /// <summary>
    /// Underscores and other non-letter characters pass through lowering unchanged, so Unknown_Type
    /// gives "unknown_type", underscore included.
    /// </summary>
    internal static readonly string Unknown_Type = nameof(Unknown_Type).ToLowerInvariant();
    internal static readonly string Updlock = nameof(TokenId.Updlock).ToLowerInvariant();
    /// <summary>
    /// Every letter is lowered, including the capital run at the start, so XMLNamespaces gives
    /// "xmlnamespaces". Text looked up against this set must be lowered the same way to match it.
    /// </summary>
    internal static readonly string XMLNamespaces = nameof(XMLNamespaces).ToLowerInvariant();
    internal static readonly string Xlock = nameof(TokenId.Xlock).ToLowerInvariant();
}
