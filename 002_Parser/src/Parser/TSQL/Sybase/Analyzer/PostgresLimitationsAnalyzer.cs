/*
 * Reports Sybase constructs in a parsed script that have no mechanical PostgreSQL rewrite. The
 * string overload parses first and maps any parse failure to one message. The unit overload runs
 * nine independent finders over each top-level statement; each finder looks for one family of node
 * types and yields a resolved message per hit. The messages are pooled and de-duplicated at the
 * end, and the finders share only the read-only id table.
 */
using Util;

namespace Parser.TSQL.Sybase.Analyzer;

/// <summary>
/// Static helpers for the Sybase → PostgreSQL validation path.
/// Detects Sybase constructs that cannot be mechanically rewritten
/// to an equivalent PostgreSQL representation.
/// </summary>
public static class PostgresLimitationsAnalyzer
{
    /// <summary>
    /// Message ids whose resolved text is compared case-insensitively with prefixed names in
    /// FindPrefixedNameLimitations.
    /// </summary>
    private static readonly int[] PrefixedNameIds =
    [
        -322551778, -322551730, -322444868, -322441677, -322444808,
        -322444837, -322444884, -322441619, -322551703, -322550823
    ];

    /// <summary>
    /// Parses <paramref name="sql"/> and analyzes the resulting compilation unit.
    /// </summary>
    public static string[] DetectLimitations(string sql)
    {
        Parser.Base.BaseCompilationUnit unit;
        // A null unit and any exception, including the TranspilationException raised on syntax
        // errors, both become the same single message, so this overload never throws from parsing.
        try
        {
            unit = Api.ParseScript(sql);
            if (unit == null)
                return [ StringResolver.GetString(-322573418) ];
        }
        catch
        {
            return [ StringResolver.GetString(-322573418) ];
        }
        return DetectLimitations(unit);
    }

    /// <summary>
    /// Walks <paramref name="unit"/> and returns a string for each Sybase construct
    /// that cannot be mechanically rewritten to PostgreSQL.
    /// </summary>
    public static string[] DetectLimitations(Parser.Base.BaseCompilationUnit unit)
    {
        var limitations = new List<string>();

        // Only top-level statements are iterated; most finders then search the statement's
        // descendants, but FindStatementKindLimitations tests only the statement node itself.
        foreach (Parser.Base.AstNode stmt in unit.Statements)
        {
            limitations.AddRange(FindContainerStatementLimitations(stmt));
            limitations.AddRange(FindMultiListLimitations(stmt));
            limitations.AddRange(FindForXmlLimitations(stmt));
            limitations.AddRange(FindCompoundAndMultiPartLimitations(stmt));
            limitations.AddRange(FindQueryOptionNameLimitations(stmt));
            limitations.AddRange(FindPredicateAndIndexLimitations(stmt));
            limitations.AddRange(FindStatementKindLimitations(stmt));
            limitations.AddRange(FindPrefixedNameLimitations(stmt));
            limitations.AddRange(FindFlaggedQueryOptionLimitations(stmt));
        }

        // Distinct keeps first-occurrence order, so ten ContainerStatement hits across statements
        // collapse to one entry at the position of the first.
        return limitations.Distinct().ToArray();
    }

    private static IEnumerable<string> FindContainerStatementLimitations(Parser.Base.AstNode node)
    {
        return node.GetAllChildrenRecursivelyOfType<ContainerStatement>().Select(_ => StringResolver.GetString(-322570797));
    }

    private static IEnumerable<string> FindMultiListLimitations(Parser.Base.AstNode node)
    {
        foreach (var list in node.GetAllChildrenRecursivelyOfType<MultiListNode>())
        {
            // A list with neither Tail nor Lead set is skipped; either one being set is enough to
            // report it.
            if (list.Tail == null && list.Lead == null)
                continue;
            yield return StringResolver.GetString(-322574054);
        }
    }

    private static IEnumerable<string> FindForXmlLimitations(Parser.Base.AstNode node)
    {
        foreach (var forClause in node.GetAllChildrenRecursivelyOfType<ForClauseNode>())
        {
            if (forClause.GetForClauseType() != Parser.TSQL.Base.ForClauseType.Xml)
                continue;
            yield return StringResolver.GetString(-322570751);
        }
    }

    private static IEnumerable<string> FindCompoundAndMultiPartLimitations(Parser.Base.AstNode node)
    {
        foreach (var _ in node.GetAllChildrenRecursivelyOfType<CompoundNode>())
            yield return StringResolver.GetString(-322570636);

        foreach (var _ in node.GetAllChildrenRecursivelyOfType<MultiPartNode>())
            yield return StringResolver.GetString(-322573920);
    }

    private static IEnumerable<string> FindQueryOptionNameLimitations(Parser.Base.AstNode node)
    {
        foreach (var options in node.GetAllChildrenRecursivelyOfType<QueryOptionsNode>())
        {
            // A missing Name yields null through the ?. operator, and that option node is skipped.
            var name = options.Name?.GetObjectName4();
            if (name != null &&
                (name.EqInsensitive(StringResolver.GetString(-322548711).AsSpan()) ||
                 name.EqInsensitive(StringResolver.GetString(-322548608).AsSpan())))
            {
                yield return StringResolver.GetString(-322570566);
                // Stopping at the first match caps this finder at one message per statement,
                // however many option nodes match.
                yield break;
            }
        }
    }

    private static IEnumerable<string> FindPredicateAndIndexLimitations(Parser.Base.AstNode node)
    {
        var contains = node.GetAllChildrenRecursivelyOfType<ContainsPredicate>().Select(_ => StringResolver.GetString(-322570894));
        var indexes = node.GetAllChildrenRecursivelyOfType<IndexDefinition2>().Select(_ => StringResolver.GetString(-322571203));
        var freeText = node.GetAllChildrenRecursivelyOfType<FreeTextFunctionNode>().Select(_ => StringResolver.GetString(-322570347));
        var tableOptions = node.GetAllChildrenRecursivelyOfType<TableOptionsNode3>().Select(_ => StringResolver.GetString(-322570462));
        // Four lazy sequences are concatenated in order, one message per node found; repeats are
        // removed later in DetectLimitations.
        return contains.Concat(indexes).Concat(freeText).Concat(tableOptions);
    }

    private static IEnumerable<string> FindStatementKindLimitations(Parser.Base.AstNode node)
    {
        var result = new List<string>();
        // The type checks are not exclusive, so a node matching several types adds one message for
        // each match.
        if (node is TriggerStatement)
            result.Add(StringResolver.GetString(-322573384));
        if (node is TriggerStatement4)
            result.Add(StringResolver.GetString(-322573531));
        // A null Condition or Name concatenates as nothing, so prefix + null + suffix gives just
        // prefix + suffix.
        if (node is CompoundStatement3 compound)
            result.Add(StringResolver.GetString(-322573614) + compound.Condition?.Name + StringResolver.GetString(-322573581));
        if (node is NameListNode nameList)
            result.Add(StringResolver.GetString(-322573757) + nameList.FirstName?.Name + StringResolver.GetString(-322573726));
        return result;
    }

    private static IEnumerable<string> FindPrefixedNameLimitations(Parser.Base.AstNode node)
    {
        foreach (var wrapped in node.GetAllChildrenRecursivelyOfType<WrappedExpressionNode>())
        {
            var name = wrapped.Inner9?.Name;
            // Names are first filtered with an ordinal, case-sensitive prefix check, and only then
            // matched case-insensitively against the table.
            if (name == null || !name.StartsWith(StringResolver.GetString(-322574291), StringComparison.Ordinal))
                continue;
            if (PrefixedNameIds.Any(id => name.EqInsensitive(StringResolver.GetString(id).AsSpan())))
                yield return name + StringResolver.GetString(-322574302);
        }
    }

    private static IEnumerable<string> FindFlaggedQueryOptionLimitations(Parser.Base.AstNode node)
    {
        foreach (var options in node.GetAllChildrenRecursivelyOfType<QueryOptionsNode>())
        {
            var name = options.Name?.GetObjectName4();
            // Unlike FindQueryOptionNameLimitations, a matching name is not enough on its own: the
            // node must also carry at least one option.
            if (name != null &&
                name.EqInsensitive(StringResolver.GetString(-322443445).AsSpan()) &&
                options.Options.Count > 0)
            {
                yield return StringResolver.GetString(-322574002);
                yield break;
            }
        }
    }
}
