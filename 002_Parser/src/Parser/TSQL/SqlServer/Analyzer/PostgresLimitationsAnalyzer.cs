/*
 * Parses a SQL script, or takes a unit that is already parsed, and runs a fixed set of detectors
 * over each top-level statement. It gathers their message strings into one de-duplicated array.
 * Most detectors walk the statement's whole subtree with GetAllChildrenRecursivelyOfType and emit
 * one message per matching node, while DetectMisc tests only the statement node itself. Messages
 * come from StringResolver, and some have names read from the nodes joined into them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Util;

namespace Parser.TSQL.SqlServer.Analyzer;

/// <summary>
/// Detecta funcionalidades T-SQL que no tienen equivalente directo en PostgreSQL.
/// Devuelve la lista de hallazgos al analizar un script.
/// </summary>
public static class PostgresLimitationsAnalyzer
{
    /// <summary>
    /// Entry point for raw text: a null unit and any exception from parsing both return the same
    /// one-element array, so callers cannot tell the two cases apart and no detector runs.
    /// </summary>
    public static string[] DetectLimitations(string sql)
    {
        BaseCompilationUnit unit;
        try
        {
            unit = Api.ParseScript(sql);
            if (unit == null) return [StringResolver.GetString(-322573418)];
        }
        catch { return [StringResolver.GetString(-322573418)]; }
        return DetectLimitations(unit);
    }
    /// <summary>
    /// Detectors run in a fixed order for each statement, so the result lists messages first by
    /// statement order and then by detector order.
    /// </summary>
    public static string[] DetectLimitations(BaseCompilationUnit unit)
    {
        var findings = new List<string>();
        foreach (AstNode stmt in unit.Statements)
        {
            findings.AddRange(DetectContainerStatements(stmt));
            findings.AddRange(DetectOutputClauses(stmt));
            findings.AddRange(DetectForXml(stmt));
            findings.AddRange(DetectTableHints(stmt));
            findings.AddRange(DetectNamedAggregates(stmt));
            findings.AddRange(DetectFullTextAndIndexFeatures(stmt));
            findings.AddRange(DetectMisc(stmt));
            findings.AddRange(DetectReservedNames(stmt));
            findings.AddRange(DetectFunctions(stmt));
        }
        // Distinct keeps the first occurrence of each message and drops the rest, so a construct
        // found in many nodes or statements is reported once.
        return findings.Distinct().ToArray();
    }
    private static IEnumerable<string> DetectContainerStatements(AstNode a) => a.GetAllChildrenRecursivelyOfType<ContainerStatement>().Select(n => StringResolver.GetString(-322570797));
    private static IEnumerable<string> DetectOutputClauses(AstNode a)
    {
        foreach (var node in a.GetAllChildrenRecursivelyOfType<MultiListNode>())
        {
            // A MultiListNode counts only when it has a Tail or a Lead; nodes with neither are
            // ignored.
            if (node.Tail != null || node.Lead != null)
                yield return StringResolver.GetString(-322574054);
        }
    }
    private static IEnumerable<string> DetectForXml(AstNode a)
    {
        foreach (var node in a.GetAllChildrenRecursivelyOfType<ForClauseNode>())
        {
            if (node.GetForClauseType() == ForClauseType.Xml)
                yield return StringResolver.GetString(-322570751);
        }
    }
    private static IEnumerable<string> DetectTableHints(AstNode a)
    {
        // Every CompoundNode and every MultiPartNode in the subtree produces a message, with no
        // further test on its contents.
        foreach (var _ in a.GetAllChildrenRecursivelyOfType<CompoundNode>())
            yield return StringResolver.GetString(-322570636);
        foreach (var _ in a.GetAllChildrenRecursivelyOfType<MultiPartNode>())
            yield return StringResolver.GetString(-322573920);
    }
    private static IEnumerable<string> DetectNamedAggregates(AstNode a)
    {
        foreach (var node in a.GetAllChildrenRecursivelyOfType<QueryOptionsNode>())
        {
            // A null Name gives a null name, and the node is skipped.
            string name = node.Name?.GetObjectName4();
            if (name != null
                && (ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322548711).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322548608).AsSpan())))
            {
                yield return StringResolver.GetString(-322570566);
                // Stops at the first match, so this detector yields at most one message per
                // statement.
                yield break;
            }
        }
    }
    private static IEnumerable<string> DetectFullTextAndIndexFeatures(AstNode a)
    {
        var contains = a.GetAllChildrenRecursivelyOfType<ContainsPredicate>().Select(n => StringResolver.GetString(-322570894));
        var indexes = a.GetAllChildrenRecursivelyOfType<IndexDefinition2>().Select(n => StringResolver.GetString(-322571203));
        var freeText = a.GetAllChildrenRecursivelyOfType<FreeTextFunctionNode>().Select(n => StringResolver.GetString(-322570347));
        var tableOptions = a.GetAllChildrenRecursivelyOfType<TableOptionsNode3>().Select(n => StringResolver.GetString(-322570462));
        // The sequences are joined lazily, so contains, index, free-text and table-option messages
        // appear in that order.
        return contains.Concat(indexes).Concat(freeText).Concat(tableOptions);
    }
    private static IEnumerable<string> DetectMisc(AstNode a)
    {
        var findings = new List<string>();
        // These type tests look only at the statement itself, not at nested nodes, and one
        // statement can match several of them.
        if (a is TriggerStatement)
            findings.Add(StringResolver.GetString(-322573384));
        if (a is TriggerStatement4)
            findings.Add(StringResolver.GetString(-322573531));
        // A null Condition or FirstName joins as an empty string, so the message is still added
        // with nothing between its two fixed parts.
        if (a is CompoundStatement3 compound)
            findings.Add(StringResolver.GetString(-322573614) + compound.Condition?.Name + StringResolver.GetString(-322573581));
        if (a is NameListNode nameList)
            findings.Add(StringResolver.GetString(-322573757) + nameList.FirstName?.Name + StringResolver.GetString(-322573726));
        return findings;
    }
    private static IEnumerable<string> DetectReservedNames(AstNode a)
    {
        foreach (var node in a.GetAllChildrenRecursivelyOfType<WrappedExpressionNode>())
        {
            string name = node.Inner9?.Name;
            // The name must start with the fixed prefix, compared ordinally and so
            // case-sensitively, and must also equal one of the listed names, ignoring case.
            if (name != null
                && name.StartsWith(StringResolver.GetString(-322574291), StringComparison.Ordinal)
                && (ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322551778).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322551730).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322444868).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322441677).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322444808).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322444837).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322444884).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322441619).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322551703).AsSpan())
                    || ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322550823).AsSpan())))
            {
                // The message starts with the name as written in the script, so the same name in
                // different casing gives distinct messages that Distinct does not merge.
                yield return name + StringResolver.GetString(-322574302);
            }
        }
    }
    private static IEnumerable<string> DetectFunctions(AstNode a)
    {
        foreach (var node in a.GetAllChildrenRecursivelyOfType<QueryOptionsNode>())
        {
            string name = node.Name?.GetObjectName4();
            // Both tests must hold: the name matches ignoring case, and Options has at least one
            // entry; a matching name with no options is skipped.
            if (name != null
                && ExtensionsMethods.EqInsensitive(name, StringResolver.GetString(-322443445).AsSpan())
                && node.Options.Count > 0)
            {
                yield return StringResolver.GetString(-322574002);
                // As in DetectNamedAggregates, only the first qualifying node in a statement is
                // reported.
                yield break;
            }
        }
    }
}
