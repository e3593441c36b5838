/*
 * Holds the table sources of a T-SQL clause and answers two questions about them: which binding
 * context entries they expose and which table names they reference. Name collection recurses
 * through joins, taking the left side before the right, so the result follows source order. Two
 * factory methods build a one-entry list with empty text ranges, either around a table name or
 * around a subquery with an alias.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Base.Binding;
using Parser.TSQL.Base;

internal sealed class TableSourceList : AstNode
{
    private OwnedList<TableSourceNode> tableSources;

    public TableSourceList(TextRange textRange) : base(textRange)
    {
    }

    [Child] internal OwnedList<TableSourceNode> TableSources 
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this.tableSources ?? (this.tableSources = new OwnedList<TableSourceNode>(this));
    }

    public ContextInfo[] GetContextInfos()
    {
        // Context entries are concatenated in source order, with each source adding all of its
        // own.
        var contextInfos = new List<ContextInfo>();
        foreach (var tableSource in TableSources)
            contextInfos.AddRange(tableSource.ContextInfos);
        return contextInfos.ToArray();
    }

    public IEnumerable<FullyQualifiedNameNode> GetTableNames()
    {
        var names = new List<FullyQualifiedNameNode>();
        foreach (var tableSource in TableSources)
            names.AddRange(GetTableNames(tableSource));
        return names;
    }

    private List<FullyQualifiedNameNode> GetTableNames(TableSourceNode tableSource)
    {
        var names = new List<FullyQualifiedNameNode>();
        // Only joined sources and name-with-alias sources yield names, so a derived table or any
        // other source type adds nothing.
        switch (tableSource.GetSourceType())
        {
            case TableSourceType.JoinedTable:
                names.AddRange(GetTableNames(tableSource.JoinedTable));
                break;
            case TableSourceType.TableNameAlias:
                names.Add(tableSource.TableReference.Name);
                break;
        }
        return names;
    }

    /// <summary>
    /// For a source (A JOIN B) JOIN C, the left side yields A and B and the right side yields C, so
    /// the result is A, B, C.
    /// </summary>
    private List<FullyQualifiedNameNode> GetTableNames(ContextMergeNode join)
    {
        var names = new List<FullyQualifiedNameNode>();
        names.AddRange(GetTableNames(join.Left));
        names.AddRange(GetTableNames(join.Right));
        return names;
    }

    internal static TableSourceList FromTableName(FullyQualifiedNameNode tableName)
    {
        // Nodes built here have no source text, so they use TextRange.Empty throughout.
        var list = new TableSourceList(TextRange.Empty);
        var tableSource = new TableSourceNode(TextRange.Empty)
        {
            TableReference = new NamedObjectReference(TextRange.Empty) { Name = tableName }
        };
        tableSource.SetSourceType(TableSourceType.TableNameAlias);
        list.TableSources.Add(tableSource);
        return list;
    }

    internal static TableSourceList FromDerivedTable(QueryExpressionNode query, SimpleName alias)
    {
        var list = new TableSourceList(TextRange.Empty);
        // The query goes in Part1 and the alias in Part7, and the derived table is stored in the
        // source's SampleClause with source type DerivedTable.
        var derivedTable = new DerivedTableNode(TextRange.Empty) { Part1 = query };
        derivedTable.SetDerivedTableType(DerivedTableType.Subquery);
        derivedTable.Part7 = alias;
        var tableSource = new TableSourceNode(TextRange.Empty) { SampleClause = derivedTable };
        tableSource.SetSourceType(TableSourceType.DerivedTable);
        list.TableSources.Add(tableSource);
        return list;
    }

    public override string NodeName => StringResolver.GetString(-322513671);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableSources != null)
            foreach (var item in TableSources)
            {
                if (item != null)
                    visitor.Visit(item);
            }

        base.AcceptChildren(ref visitor);
    }
}
