/*
 * Holds one foreign-key column pair: the local constrained column and the primary-key column it
 * references. As a record, two mappings with the same pair of names compare equal.
 */
using System.Diagnostics;

namespace MetaAdapter.Base.Model;

/// <summary>
/// Serializable representation of a single foreign-key column mapping.
/// Records which local column (<see cref="FkColumnName"/>) references which primary-key column (<see cref="PkColumnName"/>).
/// </summary>
[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record FkColumnModel
{
    /// <summary>
    /// The debugger text joins the primary-key column name and then the foreign-key column name,
    /// separated by fixed resolved strings.
    /// </summary>
    string DebuggerDisplay =>
        $"{StringResolver.GetString(1332240700)}{StringResolver.GetString(1332240840)}{PkColumnName}{StringResolver.GetString(1332240860)}{FkColumnName}";

    /// <summary>
    /// Name of the primary-key column referenced by this mapping.
    /// </summary>
    public string PkColumnName { get; init; }

    /// <summary>
    /// Name of the local column that is constrained by this mapping.
    /// </summary>
    public string FkColumnName { get; init; }
}
