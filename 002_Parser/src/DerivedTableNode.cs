/*
 * A parenthesized table source of the T-SQL tree. Its kind says which body it holds: Part1 a
 * query, Part2 a VALUES list, Part3 a MERGE, Part4 an UPDATE, Part5 an INSERT or Part6 a DELETE.
 * Part7 is the optional alias and Items the optional column names after it. The parsers fill it,
 * the printers and the Omni converter read it; children are visited in part order, then Items.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class DerivedTableNode : AstNode
{
    private DerivedTableType _derivedTableType;
    private QueryExpressionNode _part1;
    private EntryListNode3 _part2;
    private MergeStatement8 _part3;
    private UpdateStatement2 _part4;
    private InsertStatement _part5;
    private DeleteStatement _part6;
    private SimpleName _part7;
    private OwnedList<SimpleName> _items;

    public DerivedTableNode(TextRange textRange) : base(textRange)
    {
    }

    internal DerivedTableType GetDerivedTableType() => _derivedTableType;

    internal void SetDerivedTableType(DerivedTableType value) => _derivedTableType = value;

    [Child]
    internal QueryExpressionNode Part1
    {
        get => _part1;
        set { _part1 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal EntryListNode3 Part2
    {
        get => _part2;
        set { _part2 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal MergeStatement8 Part3
    {
        get => _part3;
        set { _part3 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal UpdateStatement2 Part4
    {
        get => _part4;
        set { _part4 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal InsertStatement Part5
    {
        get => _part5;
        set { _part5 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal DeleteStatement Part6
    {
        get => _part6;
        set { _part6 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Part7
    {
        get => _part7;
        set { _part7 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<SimpleName> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<SimpleName>(this);
    }

    public override string NodeName => nameof(DerivedTableNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Part1 != null)
            visitor.Visit(Part1);
        if (Part2 != null)
            visitor.Visit(Part2);
        if (Part3 != null)
            visitor.Visit(Part3);
        if (Part4 != null)
            visitor.Visit(Part4);
        if (Part5 != null)
            visitor.Visit(Part5);
        if (Part6 != null)
            visitor.Visit(Part6);
        if (Part7 != null)
            visitor.Visit(Part7);
        if (_items != null)
        {
            foreach (var item in _items)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
