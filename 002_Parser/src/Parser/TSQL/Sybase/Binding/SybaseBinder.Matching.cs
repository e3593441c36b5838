/*
 * Name tests the Sybase binder's lookups share: a context matches a name node when the engine's
 * name rules (case, quoting) say their names are equal; the UNPIVOT column test ignores case.
 */
using System;
using Parser.Base.Binding;
using Parser.Base.Interfaces;

namespace Parser.TSQL.Sybase.Binding;

public partial class SybaseBinder
{
    private bool MatchesName(ContextInfo info, INameNode name)
        => info != null && name != null && Engine.NamesMatch(info.Name, name.FullName2);

    private static bool MatchesNameIgnoreCase(INameNode name, ContextInfo info)
        => info != null && name != null && string.Equals(info.Name.Name, name.FullName2.Name, StringComparison.OrdinalIgnoreCase);
}
