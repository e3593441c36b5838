/*
 * Groups one target database with any number of source databases and shows all their names on one
 * debugger line.
 */
using System.Collections.Immutable;
using System.Diagnostics;
using System.Linq;
using Meta;
using Meta.Model;
using Meta.Partitioning;
using Util.Extensions;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public class MetaModel
{
    /// <summary>
    /// Defaults to an empty array because the debugger text enumerates it, and a default
    /// ImmutableArray would throw when enumerated.
    /// </summary>
    public ImmutableArray<DatabaseModel> Sources { get; init; } = ImmutableArray<DatabaseModel>.Empty;

    public DatabaseModel Target { get; init; }

    private string DebuggerDisplay
        => $"{StringResolver.GetString(1332242048)}{StringResolver.GetString(1332326976)}{string.Join(StringResolver.GetString(1332333949), Sources.Select(x => x.Name.Name))}{StringResolver.GetString(1332242064)}{Target.Name.Name}";
}
