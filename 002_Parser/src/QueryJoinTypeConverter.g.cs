using System;

internal static class QueryJoinTypeConverter
{
    internal static Parser.Omni.QueryJoinType ToOmniJoinType(Parser.Teradata.QueryJoinType value) => value switch
    {
        Parser.Teradata.QueryJoinType.None      => Parser.Omni.QueryJoinType.None,
        Parser.Teradata.QueryJoinType.Invalid   => Parser.Omni.QueryJoinType.Invalid,
        Parser.Teradata.QueryJoinType.Union     => Parser.Omni.QueryJoinType.Union,
        Parser.Teradata.QueryJoinType.UnionAll  => Parser.Omni.QueryJoinType.UnionAll,
        Parser.Teradata.QueryJoinType.Except    => Parser.Omni.QueryJoinType.Except,
        Parser.Teradata.QueryJoinType.Intersect => Parser.Omni.QueryJoinType.Intersect,
        _ => throw new NotImplementedException(),
    };

    internal static Parser.Teradata.QueryJoinType ToTeradataJoinType(Parser.Omni.QueryJoinType value) => value switch
    {
        Parser.Omni.QueryJoinType.None      => Parser.Teradata.QueryJoinType.None,
        Parser.Omni.QueryJoinType.Invalid   => Parser.Teradata.QueryJoinType.Invalid,
        Parser.Omni.QueryJoinType.Union     => Parser.Teradata.QueryJoinType.Union,
        Parser.Omni.QueryJoinType.UnionAll  => Parser.Teradata.QueryJoinType.UnionAll,
        Parser.Omni.QueryJoinType.Except    => Parser.Teradata.QueryJoinType.Except,
        Parser.Omni.QueryJoinType.Intersect => Parser.Teradata.QueryJoinType.Intersect,
        _ => throw new NotImplementedException(),
    };
}
