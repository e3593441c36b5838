/*
 * Declares syntax-tree node classes that each record either an enum kind through Get/Set method
 * pairs or child nodes through properties that link the child back to its parent. Child lists are
 * created lazily as an OwnedList owned by the node, so callers can add items without first
 * checking for null. Each AcceptChildren override passes the non-null children to the visitor in a
 * fixed order and then calls the base class, so the node's own children are visited before any the
 * base class declares. DataTypeSpecifier also offers factory methods and resolves its type name
 * from either the base class or its own TypeName child.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Statement = Parser.TSQL.Base.Ast.Statement;

/// <summary>
/// Holds only the join type and an optional hint, and declares no children of its own, so traversal
/// relies entirely on the base class.
/// </summary>
internal sealed class TableJoinNode2 : AstNode
{
    private TableJoinType                         __type;
    /// <summary>
    /// Nullable, so null means no hint was recorded; it stays null until SetJoinHintType is given a
    /// value.
    /// </summary>
    private TableJoinHintType?                    __hint;

    public TableJoinNode2(TextRange range) : base(range)
    {
    }

    internal TableJoinType GetJoinType()
    {
        return this.__type;
    }

    internal void SetJoinType(TableJoinType type)
    {
        this.__type = type;
    }

    internal TableJoinHintType? GetJoinHintType()
    {
        return this.__hint;
    }

    internal void SetJoinHintType(TableJoinHintType? hint)
    {
        this.__hint = hint;
    }

    /// <summary>
    /// The node name is looked up through StringResolver from a numeric key each time the property
    /// is read, not stored as a literal.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322441299);
}

internal sealed class TableIndexDefinition : AstNode
{
    private IndexType                           __type;
    private TableIndexLocationType              __where;
    /// <summary>
    /// These five lists stay null until their property is first read; after that they are never
    /// reset.
    /// </summary>
    private OwnedList<ConstraintEntry>          __keyColumns;
    private OwnedList<SimpleName>               __include;
    private OwnedList<IndexDefinition>          __partitions;
    private OwnedList<SimpleName>               __filterColumns;
    private OwnedList<SimpleName>               __options;
    private FullyQualifiedNameNode              __identifierName;
    private SqlExpression                       __schemaName;
    private QuotedStringLiteral                 __filter;
    private SimpleName                          __expression;
    private SqlExpression                       __tail;

    public TableIndexDefinition(TextRange range) : base(range)
    {
    }

    internal IndexType GetIndexType()
    {
        return this.__type;
    }

    internal void SetIndexType(IndexType type)
    {
        this.__type = type;
    }

    internal TableIndexLocationType GetLocationType()
    {
        return this.__where;
    }

    internal void SetLocationType(TableIndexLocationType where)
    {
        this.__where = where;
    }

    [Child]
    internal FullyQualifiedNameNode IdentifierName
    {
        get { return this.__identifierName; }
        // The setter stores the value and then sets the child's parent to this node; a null value
        // is stored without any parent call.
        set
        {
            this.__identifierName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression SchemaName
    {
        get { return this.__schemaName; }
        set
        {
            this.__schemaName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Filter
    {
        get { return this.__filter; }
        set
        {
            this.__filter = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Expression
    {
        get { return this.__expression; }
        set
        {
            this.__expression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Tail
    {
        get { return this.__tail; }
        set
        {
            this.__tail = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ConstraintEntry> KeyColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__keyColumns ?? (this.__keyColumns = new OwnedList<ConstraintEntry>(this)); }
    }

    [Child]
    internal OwnedList<SimpleName> IncludeColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__include ?? (this.__include = new OwnedList<SimpleName>(this)); }
    }

    [Child]
    internal OwnedList<IndexDefinition> Partitions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__partitions ?? (this.__partitions = new OwnedList<IndexDefinition>(this)); }
    }

    [Child]
    internal OwnedList<SimpleName> FilterColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__filterColumns ?? (this.__filterColumns = new OwnedList<SimpleName>(this)); }
    }

    [Child]
    internal OwnedList<SimpleName> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__options ?? (this.__options = new OwnedList<SimpleName>(this)); }
    }

    public override string NodeName => StringResolver.GetString(-322544397);

    /// <summary>
    /// Visit order is IdentifierName, SchemaName, Filter, Expression and Tail, then the lists
    /// KeyColumns, IncludeColumns, Partitions, FilterColumns and Options. Because the list
    /// properties create their list on first read, visiting a node also allocates any lists not yet
    /// used.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.IdentifierName != null)
        {
            visitor.Visit(this.IdentifierName);
        }
        if (this.SchemaName != null)
        {
            visitor.Visit(this.SchemaName);
        }
        if (this.Filter != null)
        {
            visitor.Visit(this.Filter);
        }
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        if (this.Tail != null)
        {
            visitor.Visit(this.Tail);
        }
        if (this.KeyColumns != null)
        {
            foreach (ConstraintEntry item in this.KeyColumns)
            {
                // Null entries inside a list are skipped rather than handed to the visitor.
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.IncludeColumns != null)
        {
            foreach (SimpleName item in this.IncludeColumns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.Partitions != null)
        {
            foreach (IndexDefinition item in this.Partitions)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.FilterColumns != null)
        {
            foreach (SimpleName item in this.FilterColumns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.Options != null)
        {
            foreach (SimpleName item in this.Options)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        // The base call comes last, so anything the base class traverses is visited after this
        // node's own children.
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A statement whose only child is a SimpleName Body; it is visited before the base statement's
/// children.
/// </summary>
internal sealed class ChildStatement3 : Statement
{
    private SimpleName                                  __body;

    public ChildStatement3(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName Body
    {
        get { return this.__body; }
        set
        {
            this.__body = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322555508);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Body != null)
        {
            visitor.Visit(this.Body);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds one condition expression and three string literals, visited in the order Condition,
/// ThenValue, ElseValue, DefaultValue; any of them may be null and is then skipped.
/// </summary>
internal sealed class RangeSpecification : AstNode
{
    private SqlExpression                               __condition;
    private QuotedStringLiteral                         __thenValue;
    private QuotedStringLiteral                         __elseValue;
    private QuotedStringLiteral                         __defaultValue;

    public RangeSpecification(TextRange range) : base(range)
    {
    }

    [Child]
    internal SqlExpression Condition
    {
        get { return this.__condition; }
        set
        {
            this.__condition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral ThenValue
    {
        get { return this.__thenValue; }
        set
        {
            this.__thenValue = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral ElseValue
    {
        get { return this.__elseValue; }
        set
        {
            this.__elseValue = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral DefaultValue
    {
        get { return this.__defaultValue; }
        set
        {
            this.__defaultValue = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322563439);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Condition != null)
        {
            visitor.Visit(this.Condition);
        }
        if (this.ThenValue != null)
        {
            visitor.Visit(this.ThenValue);
        }
        if (this.ElseValue != null)
        {
            visitor.Visit(this.ElseValue);
        }
        if (this.DefaultValue != null)
        {
            visitor.Visit(this.DefaultValue);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class DataTypeSpecifier : DataTypeReference
{
    /// <summary>
    /// Plain flags that default to false; they are not children and are never visited.
    /// </summary>
    private bool                                        __isNullable;
    private bool                                        __isCollated;
    private OwnedList<ColumnDefinitionNode4>            __arguments;
    private FullyQualifiedNameNode                      __typeName;
    private FullyQualifiedNameNode                      __scale;

    public DataTypeSpecifier(TextRange range) : base(range)
    {
    }

    internal bool GetIsNullable()
    {
        return this.__isNullable;
    }

    internal void SetIsNullable(bool value)
    {
        this.__isNullable = value;
    }

    internal bool GetIsCollated()
    {
        return this.__isCollated;
    }

    internal void SetIsCollated(bool value)
    {
        this.__isCollated = value;
    }

    /// <summary>
    /// Read by GetTypeName when the data type is UserDefined.
    /// </summary>
    [Child]
    internal FullyQualifiedNameNode TypeName
    {
        get { return this.__typeName; }
        set
        {
            this.__typeName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode Scale
    {
        get { return this.__scale; }
        set
        {
            this.__scale = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ColumnDefinitionNode4> Arguments
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__arguments ?? (this.__arguments = new OwnedList<ColumnDefinitionNode4>(this)); }
    }

    /// <summary>
    /// Builds a node with an empty text range, so it is not tied to any position in the source. The
    /// two literals go to the base FirstChild and SecondChild in the object initializer, and the
    /// data type is set afterwards. For example, Create4(t, a, b) returns a node whose FirstChild
    /// is a, whose SecondChild is b and whose data type is t.
    /// </summary>
    public static DataTypeSpecifier Create4(DataType type, NumericLiteral first, NumericLiteral second)
    {
        DataTypeSpecifier specifier = new DataTypeSpecifier(TextRange.Empty) { FirstChild = first, SecondChild = second };
        specifier.SetDataType(type);
        return specifier;
    }

    /// <summary>
    /// Same as Create4 but with no literal children; only the data type and an empty range are set.
    /// </summary>
    public static DataTypeSpecifier Create5(DataType type)
    {
        DataTypeSpecifier specifier = new DataTypeSpecifier(TextRange.Empty);
        specifier.SetDataType(type);
        return specifier;
    }

    /// <summary>
    /// For every data type except UserDefined, the base class supplies the name. For UserDefined,
    /// the written text of TypeName is returned instead, so TypeName must be set in that case or
    /// the call throws a NullReferenceException.
    /// </summary>
    internal override string GetTypeName()
    {
        if (this.GetDataType() != DataType.UserDefined)
        {
            return base.GetTypeName();
        }
        return this.TypeName.AsString;
    }

    public override string NodeName => StringResolver.GetString(-322514013);

    /// <summary>
    /// Visit order is TypeName, Scale, then each non-null entry of Arguments, then the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.TypeName != null)
        {
            visitor.Visit(this.TypeName);
        }
        if (this.Scale != null)
        {
            visitor.Visit(this.Scale);
        }
        if (this.Arguments != null)
        {
            foreach (ColumnDefinitionNode4 item in this.Arguments)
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
/// Same shape as ChildStatement3, with one SimpleName Body, but it resolves a different node name.
/// </summary>
internal sealed class WrappedStatement10 : Statement
{
    private SimpleName                                  __body;

    public WrappedStatement10(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName Body
    {
        get { return this.__body; }
        set
        {
            this.__body = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322556089);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Body != null)
        {
            visitor.Visit(this.Body);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Records only a view attribute kind; it has no children to visit.
/// </summary>
internal sealed class ViewAttributeNode : AstNode
{
    private ViewAttributeType                   __type;

    public ViewAttributeNode(TextRange range) : base(range)
    {
    }

    internal ViewAttributeType GetAttributeType()
    {
        return this.__type;
    }

    internal void SetAttributeType(ViewAttributeType attribute)
    {
        this.__type = attribute;
    }

    public override string NodeName => StringResolver.GetString(-322547601);
}

/// <summary>
/// Start and End are visited before Items, even though the Items field is declared first.
/// </summary>
internal sealed class PairedListNode : AstNode
{
    private OwnedList<EmptyNode6>                       __items;
    private SqlExpression                               __start;
    private SqlExpression                               __end;

    public PairedListNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal SqlExpression Start
    {
        get { return this.__start; }
        set
        {
            this.__start = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression End
    {
        get { return this.__end; }
        set
        {
            this.__end = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<EmptyNode6> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return this.__items ?? (this.__items = new OwnedList<EmptyNode6>(this)); }
    }

    public override string NodeName => StringResolver.GetString(-322557236);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Start != null)
        {
            visitor.Visit(this.Start);
        }
        if (this.End != null)
        {
            visitor.Visit(this.End);
        }
        if (this.Items != null)
        {
            foreach (EmptyNode6 item in this.Items)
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
/// Wraps a single operand expression, which is visited only when it is set.
/// </summary>
internal sealed class SingleChildNode : AstNode
{
    private SqlExpression                               __operand;

    public SingleChildNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal SqlExpression Operand
    {
        get { return this.__operand; }
        set
        {
            this.__operand = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322557672);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Operand != null)
        {
            visitor.Visit(this.Operand);
        }
        base.AcceptChildren(ref visitor);
    }
}
