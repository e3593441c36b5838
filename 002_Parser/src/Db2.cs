/*
 * Models parsed DB2 SQL fragments as tree nodes, and converts a CREATE VIEW into the neutral
 * CreateView model. Every node takes its source TextRange at construction. Single children are
 * tied back to their owner through SetParentNode when assigned, and list children live in an
 * OwnedList created with the node as its owner. AcceptChildren hands each non-null child to the
 * visitor in a fixed order and then defers to the base node, so a visitor sees a node's own
 * children before anything the base class contributes.
 */
using System.Linq;
using Parser.Base;
using Parser.Db2;
using Parser.Omni.Ast;

internal sealed class ItemListNode11 : AstNode
{
    /// <summary>
    /// Stays null until Items is first read, then holds a list owned by this node.
    /// </summary>
    private OwnedList<ColumnReference> _items;

    public ItemListNode11(
        TextRange range
    )
        : base(range)
    {
    }

    /// <summary>
    /// The getter never returns null, because ??= replaces a null field with a new owned list.
    /// Reading Items, even from AcceptChildren, therefore allocates an empty list on a node that
    /// had none.
    /// </summary>
    [Child] internal OwnedList<ColumnReference> Items
    {
        [global::System.Runtime.CompilerServices.MethodImpl(
            global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get
        => _items ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322562858);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // Items are visited in list order, and null entries are skipped rather than passed to the
        // visitor.
        if (Items != null)
        { foreach (var i in Items)
            { if (i != null) visitor.Visit(i); }}
        // Base children come after the items, so a visitor always meets this node's own entries
        // first.
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class FunctionCallNode : AstNode
{
    /// <summary>
    /// Plain value rather than a child: it gets no parent link, is not visited, and is reached only
    /// through GetDesignatorType and SetDesignatorType.
    /// </summary>
    private FunctionDesignatorType _designatorType;
    private OwnedList<DataTypeNode> _arguments;
    private QualifiedName2 _first;
    private QualifiedName2 _second;

    public FunctionCallNode(
        TextRange range
    )
        : base(range)
    {
    }

    internal FunctionDesignatorType GetDesignatorType()
        => _designatorType;

    internal void SetDesignatorType(
        FunctionDesignatorType value
    ){
        _designatorType = value;
    }

    [Child] internal QualifiedName2 First
    {
        get => _first;
        // Assigning a child records this node as its parent; assigning null only clears the field,
        // since the null-conditional call then does nothing.
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal QualifiedName2 Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OwnedList<DataTypeNode> Arguments
    {
        [global::System.Runtime.CompilerServices.MethodImpl(
            global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get
        => _arguments ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322513848);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // The order is First, then Second, then each argument in list order, then base children;
        // an absent First or Second is simply skipped.
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        if (Arguments != null)
        { foreach (var i in Arguments)
            { if (i != null) visitor.Visit(i); }}
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class AssignmentNode4 : AstNode
{
    private QuotedStringLiteral _target;
    private PlatformTypeNode _value;

    public AssignmentNode4(
        TextRange range
    )
        : base(range)
    {
    }

    [Child] internal QuotedStringLiteral Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal PlatformTypeNode Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322558631);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // Target is visited before Value, so visitors see the two sides in that order.
        if (Target != null) visitor.Visit(Target);
        if (Value != null) visitor.Visit(Value);
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class InPredicate2 : AstNode
{
    /// <summary>
    /// The negation flag sits outside the child set, so a walk over children never reaches it; read
    /// it with GetIsNegated.
    /// </summary>
    private bool _isNegated;
    private OwnedList<SizeSpecification> _values;
    private SimpleName _operand;

    public InPredicate2(
        TextRange range
    )
        : base(range)
    {
    }

    internal bool GetIsNegated()
        => _isNegated;

    internal void SetIsNegated(
        bool value
    ){
        _isNegated = value;
    }

    [Child] internal SimpleName Operand
    {
        get => _operand;
        set
        {
            _operand = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OwnedList<SizeSpecification> Values
    {
        [global::System.Runtime.CompilerServices.MethodImpl(
            global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get
        => _values ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322572380);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // Operand reaches the visitor before any entry of Values, and null entries in Values are
        // skipped.
        if (Operand != null) visitor.Visit(Operand);
        if (Values != null)
        { foreach (var i in Values)
            { if (i != null) visitor.Visit(i); }}
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class ParenthesizedNode4 : AstNode
{
    private SqlExpression _inner;

    public ParenthesizedNode4(
        TextRange range
    )
        : base(range)
    {
    }

    [Child] internal SqlExpression Inner
    {
        get => _inner;
        set
        {
            _inner = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322557631);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // With no Inner set, only the base children are visited.
        if (Inner != null) visitor.Visit(Inner);
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class LikePredicate : AstNode
{
    private SimpleName _operand;
    private DataTypeReference _pattern;

    public LikePredicate(
        TextRange range
    )
        : base(range)
    {
    }

    [Child] internal SimpleName Operand
    {
        get => _operand;
        set
        {
            _operand = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal DataTypeReference Pattern
    {
        get => _pattern;
        set
        {
            _pattern = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322555627);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // Operand is visited before Pattern; either may be absent and is then skipped.
        if (Operand != null) visitor.Visit(Operand);
        if (Pattern != null) visitor.Visit(Pattern);
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class CreateViewStatement5 : Parser.Db2.Ast.Statement
{
    private bool _orReplace;
    private OwnedList<IdentifierExpression> _aliases;
    private OwnedList<CreateViewOptionNode> _options;
    private QualifiedName2 _viewName;
    private FullSelectNode _query;
    private IdentifierExpression _comment;
    private TableReferenceNode _columns;
    private PairedOptionNode _checkOption;
    private WithClauseNode2 _with;

    public CreateViewStatement5(
        TextRange range
    )
        : base(range)
    {
    }

    /// <summary>
    /// Requires Query and ViewName to be set. Query is dereferenced both for the range of the
    /// wrapping Select and for BuildSubquery, and ViewName for the converted name, so a null in
    /// either throws NullReferenceException. The steps run in order: build the subquery, attach the
    /// converted WITH clause to it, then wrap the name, the select and the aliases into a
    /// CreateView spanning this statement's range.
    /// </summary>
    internal CreateView BuildOmniView()
    {
        var subQuery = new Select(this.Query.TextRange)
        {
            Subquery = this.Query.BuildSubquery()
        };

        // Must run after BuildSubquery, because the WITH clause is stored on the subquery object
        // that call produced. Without a WITH clause, the subquery keeps whatever With value
        // BuildSubquery gave it.
        if (this.With != null)
        {
            subQuery.Subquery.With = this.With.ToWithClause();
        }

        // Aliases are converted in source order. An empty alias list yields an empty array, never
        // null, because the Aliases getter always supplies a list.
        return new CreateView(TextRange)
        {
            Name = ViewName.ToOmniFullName(),
            Select = subQuery,
            Aliases = Aliases.Select(a => a.ToOmniIdentifier()).ToArray(),
        };
    }

    internal bool GetOrReplace()
        => _orReplace;

    internal void SetOrReplace(
        bool value
    ){
        _orReplace = value;
    }

    [Child] internal QualifiedName2 ViewName
    {
        get => _viewName;
        set
        {
            _viewName = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal FullSelectNode Query
    {
        get => _query;
        set
        {
            _query = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal IdentifierExpression Comment
    {
        get => _comment;
        set
        {
            _comment = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal TableReferenceNode Columns
    {
        get => _columns;
        set
        {
            _columns = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal PairedOptionNode CheckOption
    {
        get => _checkOption;
        set
        {
            _checkOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal WithClauseNode2 With
    {
        get => _with;
        set
        {
            _with = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OwnedList<IdentifierExpression> Aliases
    {
        // Like Options below, this list is created on first read and owned by the statement, so
        // BuildOmniView and AcceptChildren can enumerate it without a null check.
        [global::System.Runtime.CompilerServices.MethodImpl(
            global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get
        => _aliases ??= new(this);
    }

    [Child] internal OwnedList<CreateViewOptionNode> Options
    {
        [global::System.Runtime.CompilerServices.MethodImpl(
            global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get
        => _options ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322514901);

    public override void AcceptChildren<TVisitor>(
        ref TVisitor visitor
    )
    {
        // The single-valued slots are visited in declaration order, then every alias, then every
        // option, and finally the base children.
        if (ViewName != null) visitor.Visit(ViewName);
        if (Query != null) visitor.Visit(Query);
        if (Comment != null) visitor.Visit(Comment);
        if (Columns != null) visitor.Visit(Columns);
        if (CheckOption != null) visitor.Visit(CheckOption);
        if (With != null) visitor.Visit(With);
        if (Aliases != null)
        { foreach (var i in Aliases)
            { if (i != null) visitor.Visit(i); }}
        if (Options != null)
        { foreach (var i in Options)
            { if (i != null) visitor.Visit(i); }}
        base.AcceptChildren(ref visitor);
    }
}
