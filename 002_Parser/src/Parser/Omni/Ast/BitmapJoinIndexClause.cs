/*
 * Holds the parts of a bitmap join index clause: a table with optional alias, partitioning and
 * index attributes, FROM and WHERE clauses, and an array of indexed items. Every child is set once
 * in an object initializer and linked to this node as it is set. The constructor counts as setting
 * all required members, so new BitmapJoinIndexClause(range) alone compiles and leaves every child
 * null; AcceptChildren therefore skips nulls, visiting children in declaration order with Items
 * last.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Оператор "CREATE BIDGEMAP JOIN INDEX".
/// </summary>
public class BitmapJoinIndexClause : AstNode
{
    private FullName? _tableName;
    private Identifier? _alias;
    private LocalPartitionedIndex? _localPartitionedIndex;
    private IndexAttributes? _indexAttributes;
    private FromClause? _from;
    private WhereClause? _where;
    /// <summary>
    /// Declared non-nullable but still null when the initializer omits it, hence the null checks in
    /// the init accessor and during traversal.
    /// </summary>
    private DescendableExpression[] _items;

    [Child]
    public required FullName? TableName
    {
        get => _tableName;
        init
        {
            _tableName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required Identifier? Alias
    {
        get => _alias;
        init
        {
            _alias = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required LocalPartitionedIndex? LocalPartitionedIndex
    {
        get => _localPartitionedIndex;
        init
        {
            _localPartitionedIndex = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required IndexAttributes? IndexAttributes
    {
        get => _indexAttributes;
        init
        {
            _indexAttributes = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required FromClause? From
    {
        get => _from;
        init
        {
            _from = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required WhereClause? Where
    {
        get => _where;
        init
        {
            _where = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required DescendableExpression[] Items
    {
        get => _items;
        init
        {
            _items = value;
            if (value != null)
            {
                // Each non-null item is linked to this clause; null entries stay in the array but
                // are skipped here and when visiting.
                foreach (var item in value)
                {
                    item?.SetParentNode(this);
                }
            }
        }
    }
    [SetsRequiredMembers]
    public BitmapJoinIndexClause(TextRange textRange)
        : base(textRange)
    { }

    public override string NodeName => "битмап_джойн_индекс";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableName != null)
        {
            visitor.Visit(TableName);
        }
        if (Alias != null)
        {
            visitor.Visit(Alias);
        }
        if (LocalPartitionedIndex != null)
        {
            visitor.Visit(LocalPartitionedIndex);
        }
        if (IndexAttributes != null)
        {
            visitor.Visit(IndexAttributes);
        }
        if (From != null)
        {
            visitor.Visit(From);
        }
        if (Where != null)
        {
            visitor.Visit(Where);
        }
        if (Items != null)
        {
            foreach (var item in Items)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        // Base processing comes only after every child of this clause has been visited.
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
