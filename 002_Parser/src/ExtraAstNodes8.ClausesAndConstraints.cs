/*
 * Declares syntax-tree node classes for the Db2 dialect. They follow the same patterns: enum-only
 * nodes expose a Get/Set pair, child properties set the parent link, lists are created lazily and
 * owned by the node, and AcceptChildren visits non-null children before calling the base class.
 * TableSampleClause2, GroupingSetItem and CheckConstraint2 carry children; the rest hold only an
 * enum kind or nothing.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;
using Expression = Parser.Db2.Ast.Expression;
using GroupingSetItemType = Parser.TSQL.Base.GroupingSetItemType;
using Statement = Parser.Db2.Ast.Statement;

internal sealed class GenerationAlterationNode : AstNode
{
    private GenerationAlterationType               __type;
    
    public GenerationAlterationNode(TextRange range) : base(range)
    {
    }
    
    internal GenerationAlterationType GetAlterationType()
    {
        return this.__type;
    }

    internal void SetAlterationType(GenerationAlterationType type)
    {
        this.__type = type;
    }
    
    public override string NodeName => StringResolver.GetString(-322513024);
}

/// <summary>
/// Carries no state beyond the base Statement; it contributes only its own node name and relies on
/// base traversal.
/// </summary>
internal sealed class PlaceholderStatement : Statement
{
    public PlaceholderStatement(TextRange range) : base(range)
    {
    }
    
    public override string NodeName => StringResolver.GetString(-322518189);
}

internal sealed class CreateViewOptionNode : AstNode
{
    private CreateViewOptionType                   __type;
    
    public CreateViewOptionNode(TextRange range) : base(range)
    {
    }

    internal CreateViewOptionType GetOption()
    {
        return this.__type;
    }

    internal void SetOption(CreateViewOptionType type)
    {
        this.__type = type;
    }
    
    public override string NodeName => StringResolver.GetString(-322514856);
}

/// <summary>
/// The sampling kind is a plain enum and is not visited; the two expression children are visited in
/// the order Percent, then RepeatSeed.
/// </summary>
internal sealed class TableSampleClause2 : AstNode
{
    private TableSampleType                       __type;
    private Expression                            __percent;
    private Expression                            __repeatSeed;
    
    public TableSampleClause2(TextRange range) : base(range)
    {
    }
    
    internal TableSampleType GetSamplingType()
    {
        return this.__type;
    }

    internal void SetSamplingType(TableSampleType type)
    {
        this.__type = type;
    }
    
    [Child]
    internal Expression Percent
    {
        get { return this.__percent; }
        set
        {
            this.__percent = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    internal Expression RepeatSeed
    {
        get { return this.__repeatSeed; }
        set
        {
            this.__repeatSeed = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322518119);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Percent != null)
        {
            visitor.Visit(this.Percent);
        }
        if (this.RepeatSeed != null)
        {
            visitor.Visit(this.RepeatSeed);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// The __list field is exposed as Members; the visit order is Expression, Alias, then each non-null
/// member.
/// </summary>
internal sealed class GroupingSetItem : AstNode
{
    private GroupingSetItemType                     __type;
    private OwnedList<SqlExpression>                __list;
    private ItemListNode11                          __expression;
    private ColumnList3                             __alias;
    
    public GroupingSetItem(TextRange range) : base(range)
    {
    }

    internal GroupingSetItemType GetItemType()
    {
        return this.__type;
    }

    internal void SetItemType(GroupingSetItemType type)
    {
        this.__type = type;
    }
    
    [Child]
    internal ItemListNode11 Expression
    {
        get { return this.__expression; }
        set
        {
            this.__expression = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    internal ColumnList3 Alias
    {
        get { return this.__alias; }
        set
        {
            this.__alias = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<SqlExpression> Members
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.__list ?? (this.__list = new OwnedList<SqlExpression>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322560492);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        if (this.Alias != null)
        {
            visitor.Visit(this.Alias);
        }
        if (this.Members != null)
        {
            foreach (SqlExpression item in this.Members)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// The condition kind is not visited; Values entries are all visited before any Columns entry.
/// </summary>
internal sealed class CheckConstraint2 : AstNode
{
    private CheckConditionType                      __type;
    private OwnedList<Expression>                   __values;
    private OwnedList<Expression>                   __columns;
    
    public CheckConstraint2(TextRange range) : base(range)
    {
    }

    internal CheckConditionType GetConditionType()
    {
        return this.__type;
    }

    internal void SetConditionType(CheckConditionType type)
    {
        this.__type = type;
    }
    
    [Child]
    internal OwnedList<Expression> Values
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__values ?? (this.__values = new OwnedList<Expression>(this)); }
    }

    [Child]
    internal OwnedList<Expression> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__columns ?? (this.__columns = new OwnedList<Expression>(this)); }
    }
    
    public override string NodeName => StringResolver.GetString(-322510908);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Values != null)
        {
            foreach (Expression item in this.Values)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.Columns != null)
        {
            foreach (Expression item in this.Columns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
