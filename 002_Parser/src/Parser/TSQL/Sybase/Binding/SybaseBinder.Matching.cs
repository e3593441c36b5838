/*
 * Name test the Sybase binder's column lookups share: a context matches a name node when the
 * engine's name rules (case, quoting) say their names are equal.
 */
using Parser.Base.Binding;
using Parser.Base.Interfaces;

namespace Parser.TSQL.Sybase.Binding;

public partial class SybaseBinder
{
    private bool MatchesName(ContextInfo info, INameNode name)
        => info != null && name != null && Engine.NamesMatch(info.Name, name.FullName2);
}
