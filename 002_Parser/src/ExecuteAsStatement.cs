/*
 * Represents an EXECUTE AS style statement as a tree node with six single-child slots, three child
 * lists and a plain ExecuteAsWhat value that is stored but never visited. A single slot takes
 * ownership by pointing the assigned node's parent at this statement, and each list is created on
 * first read with this node as its owner. AcceptChildren walks the six single slots in declaration
 * order, then Arguments, Items and Clauses element by element, and finally the base Statement, so
 * visitors see children in that fixed order.
 */
using System.Collections.Immutable;
using System.Runtime.CompilerServices;

using Parser.Base;
using Parser.TSQL.Base.Ast;

using Parser.TSQL.Base;

internal sealed class ExecuteAsStatement : Statement
{
    private ExecuteAsWhat executeAsWhat__;
    /// <summary>
    /// This field stays null until Arguments is first read, and the same lazy rule holds for _items
    /// and _clauses.
    /// </summary>
    private OwnedList<FlaggedPairNode4> _arguments;
    private OwnedList<SqlExpression> _items;
    private OwnedList<ExecuteOptionsNode> _clauses;
    private SimpleName _principal;
    private QuotedStringLiteral _name;
    private QuotedStringLiteral _alias;
    private SimpleName _source;
    private SimpleName _destination;
    private FullyQualifiedNameNode _options;

    public ExecuteAsStatement(TextRange range) : base(range)
    {
    }

    internal ExecuteAsWhat GetExecuteAsWhat()
    {
        return executeAsWhat__;
    }

    internal void SetExecuteAsWhat(ExecuteAsWhat value)
    {
        executeAsWhat__ = value;
    }

    [Child()]
    internal SimpleName Principal
    {
        get => _principal;
        // Only a non-null value is reparented; assigning null just empties the slot, and this
        // setter does nothing to the node it replaces.
        set
        {
            _principal = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal QuotedStringLiteral Name
    {
        get => _name;
        set
        {
            _name = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal QuotedStringLiteral Alias
    {
        get => _alias;
        set
        {
            _alias = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SimpleName Source
    {
        get => _source;
        set
        {
            _source = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SimpleName Destination
    {
        get => _destination;
        set
        {
            _destination = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal FullyQualifiedNameNode Options
    {
        get => _options;
        set
        {
            _options = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal OwnedList<FlaggedPairNode4> Arguments
    {
        // The property is read-only, so callers add to the returned list rather than replace it;
        // the first read allocates the list with this node as owner, so reading never yields null.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _arguments ?? (_arguments = new OwnedList<FlaggedPairNode4>(this));
    }

    [Child()]
    internal OwnedList<SqlExpression> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ?? (_items = new OwnedList<SqlExpression>(this));
    }

    [Child()]
    internal OwnedList<ExecuteOptionsNode> Clauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _clauses ?? (_clauses = new OwnedList<ExecuteOptionsNode>(this));
    }

    public override string NodeName
        => StringResolver.GetString(-322559295);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Principal != null)
        {
            visitor.Visit(Principal);
        }

        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Alias != null)
        {
            visitor.Visit(Alias);
        }

        if (Source != null)
        {
            visitor.Visit(Source);
        }

        if (Destination != null)
        {
            visitor.Visit(Destination);
        }

        if (Options != null)
        {
            visitor.Visit(Options);
        }

        // Reading Arguments here allocates an empty list if none existed, so walking a fresh node
        // leaves three empty lists behind; null elements inside a list are skipped rather than
        // passed to the visitor.
        if (Arguments != null)
        {
            foreach (var p in Arguments)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        if (Items != null)
        {
            foreach (var p in Items)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        if (Clauses != null)
        {
            foreach (var p in Clauses)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        // Base children are visited last, after every slot and list above.
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
