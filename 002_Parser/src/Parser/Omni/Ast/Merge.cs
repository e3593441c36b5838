/*
 * Statement node derived from WithCteStatement that holds the parts of a merge: target name, Top,
 * alias, source table reference, condition, output, FOR and OPTION clauses, table hints and match
 * items. Every part is optional and is linked to the statement when assigned. AcceptChildren
 * visits the single children first, then the hint and match arrays.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Merge(TextRange textRange) : WithCteStatement(textRange)
{
    [Child] public FullName TableName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Top Top
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Identifier Alias
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public TableReference TableSource
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Visited right after TableSource and before Output.
    /// </summary>
    [Child] public Expression MergeCondition
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public OutputClause Output
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public SqlServerForClause For
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public OptionClause Option
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The hint array is stored as given; null elements are kept but neither linked nor visited.
    /// </summary>
    [Child] public TableHint[] Hints
    {
        get;
        set
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Match items are visited last, after all hints, in array order.
    /// </summary>
    [Child] public MergeMatchItem[] Matches
    {
        get;
        set
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540544);

    /// <summary>
    /// The full order is TableName, Top, Alias, TableSource, MergeCondition, Output, For, Option,
    /// each hint, each match item, then the base class walk. Any null child is skipped, so a
    /// statement with only TableName set produces a single Visit call before the base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null)
            visitor.Visit(TableName);
        if (Top != null)
            visitor.Visit(Top);
        if (Alias != null)
            visitor.Visit(Alias);
        if (TableSource != null)
            visitor.Visit(TableSource);
        if (MergeCondition != null)
            visitor.Visit(MergeCondition);
        if (Output != null)
            visitor.Visit(Output);
        if (For != null)
            visitor.Visit(For);
        if (Option != null)
            visitor.Visit(Option);

        if (Hints != null)
            foreach (var c in Hints)
                if (c != null) visitor.Visit(c);

        if (Matches != null)
            foreach (var n in Matches)
                if (n != null) visitor.Visit(n);
        base.AcceptChildren(ref visitor);
    }
}
