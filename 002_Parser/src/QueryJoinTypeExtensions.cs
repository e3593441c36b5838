/*
 * Converts set-operation join kinds between the Db2 and dialect-neutral enums, mapping each member
 * to the member of the same name in both directions. Both switches list the same eight members, so
 * a round trip returns the starting value. Any other value, such as an undefined cast, throws
 * ArgumentOutOfRangeException carrying the offending value.
 */
#pragma warning disable nullable

internal static class QueryJoinTypeExtensions
{
    /// <summary>
    /// Adding a member to either enum needs a matching arm here and in ToDb2QueryJoinType, or
    /// converting that member will throw instead of mapping.
    /// </summary>
    internal static global::Parser.Omni.QueryJoinType ToOmniQueryJoinType(this global::Parser.Db2.QueryJoinType db2JoinType) => db2JoinType switch
    {
        global::Parser.Db2.QueryJoinType.None => global::Parser.Omni.QueryJoinType.None,
        global::Parser.Db2.QueryJoinType.Invalid => global::Parser.Omni.QueryJoinType.Invalid,
        global::Parser.Db2.QueryJoinType.Union => global::Parser.Omni.QueryJoinType.Union,
        global::Parser.Db2.QueryJoinType.UnionAll => global::Parser.Omni.QueryJoinType.UnionAll,
        global::Parser.Db2.QueryJoinType.Except => global::Parser.Omni.QueryJoinType.Except,
        global::Parser.Db2.QueryJoinType.ExceptAll => global::Parser.Omni.QueryJoinType.ExceptAll,
        global::Parser.Db2.QueryJoinType.Intersect => global::Parser.Omni.QueryJoinType.Intersect,
        global::Parser.Db2.QueryJoinType.IntersectAll => global::Parser.Omni.QueryJoinType.IntersectAll,
        _ => throw new global::System.ArgumentOutOfRangeException(global::StringResolver.GetString(-322529617), db2JoinType, null)
    };

    /// <summary>
    /// Invalid maps to Invalid rather than throwing, and only values outside the listed members
    /// reach the throwing arm.
    /// </summary>
    internal static global::Parser.Db2.QueryJoinType ToDb2QueryJoinType(this global::Parser.Omni.QueryJoinType omniJoinType) => omniJoinType switch
    {
        global::Parser.Omni.QueryJoinType.None => global::Parser.Db2.QueryJoinType.None,
        global::Parser.Omni.QueryJoinType.Invalid => global::Parser.Db2.QueryJoinType.Invalid,
        global::Parser.Omni.QueryJoinType.Union => global::Parser.Db2.QueryJoinType.Union,
        global::Parser.Omni.QueryJoinType.UnionAll => global::Parser.Db2.QueryJoinType.UnionAll,
        global::Parser.Omni.QueryJoinType.Except => global::Parser.Db2.QueryJoinType.Except,
        global::Parser.Omni.QueryJoinType.ExceptAll => global::Parser.Db2.QueryJoinType.ExceptAll,
        global::Parser.Omni.QueryJoinType.Intersect => global::Parser.Db2.QueryJoinType.Intersect,
        global::Parser.Omni.QueryJoinType.IntersectAll => global::Parser.Db2.QueryJoinType.IntersectAll,
        _ => throw new global::System.ArgumentOutOfRangeException(global::StringResolver.GetString(-322529630), omniJoinType, null)
    };
}
