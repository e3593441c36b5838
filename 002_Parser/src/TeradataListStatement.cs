/*
 * A Teradata statement node with a qualified-name head, a data-type tail and a lazily created list
 * of constraint nodes. Unlike the T-SQL nodes, it derives from Parser.Teradata.Ast.Statement.
 * AcceptChildren visits Head, then Tail, then each non-null constraint, then the base statement's
 * children.
 */
using System.Runtime.CompilerServices;

using Parser.Base;

internal sealed class TeradataListStatement : Parser.Teradata.Ast.Statement
{
    /// <summary>
    /// This field is null until Entries is first read; the getter then creates it with this
    /// statement as owner, so Entries never returns null.
    /// </summary>
    private OwnedList<ConstraintNode> _entries;
    private QualifiedNameExpression _head;
    private DataTypeNode2 _tail;

    public TeradataListStatement(TextRange range) : base(range)
    {
    }

    [Child()]
    internal QualifiedNameExpression Head
    {
        get => _head;
        set
        {
            _head = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal DataTypeNode2 Tail
    {
        get => _tail;
        set
        {
            _tail = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal OwnedList<ConstraintNode> Entries
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _entries ?? (_entries = new OwnedList<ConstraintNode>(this));
    }

    public override string NodeName
        => StringResolver.GetString(-322620646);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
        {
            visitor.Visit(Head);
        }

        if (Tail != null)
        {
            visitor.Visit(Tail);
        }

        if (Entries != null)
        {
            foreach (var p in Entries)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
