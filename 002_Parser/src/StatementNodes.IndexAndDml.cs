/*
 * Defines syntax-tree node classes that hold the parts of parsed statements and clauses as typed
 * child slots, child lists, and plain flags or enum values. Each child setter records this node as
 * the new child's parent. Each list is created on first read with this node as its owner, so
 * parent links always come from the node that stores the child. AcceptChildren hands every
 * non-null child to a visitor in a fixed order, single children before lists, and then lets the
 * base class walk whatever it holds. DeleteStatement2 can also map its target, source query, where
 * part and with part into a new Parser.Omni.Ast.Delete tree.
 */
using Parser.Base;

/// <summary>
/// Holds an IndexType value, a Table and a Source name, an option node, and two lazily built column
/// lists. The index type is not a child and is never passed to a visitor.
/// </summary>
internal sealed class CreateIndexStatement2 : Parser.TSQL.Base.Ast.Statement
{
    /// <summary>
    /// Stored by value and reached only through GetIndexType and SetIndexType; it holds
    /// default(IndexType) until it is set.
    /// </summary>
    private Parser.TSQL.Base.IndexType indexType;
    /// <summary>
    /// Left null until Columns is first read; the getter then creates the list with this node as
    /// its owner.
    /// </summary>
    private OwnedList<SimpleName>? columns;
    private OwnedList<ConstraintEntry>? includedColumns;
    private FullyQualifiedNameNode? table;
    private FullyQualifiedNameNode? source;
    private OnOffOptionNode? options;
    public CreateIndexStatement2(TextRange t)
        : base(t)
    {
    }

    /// <summary>
    /// A get and set method pair rather than a property, because this value is a plain field and
    /// not a child node.
    /// </summary>
    internal Parser.TSQL.Base.IndexType GetIndexType()
    {
        return this.indexType;
    }

    internal void SetIndexType(Parser.TSQL.Base.IndexType value)
    {
        this.indexType = value;
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode? Table
    {
        get
        {
            return this.table;
        }
        set
        {
            // The field is stored before the parent link is made. Assigning null clears the slot,
            // and this setter does not touch the child that was stored before.
            this.table = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode? Source
    {
        get
        {
            return this.source;
        }
        set
        {
            this.source = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OnOffOptionNode? Options
    {
        get
        {
            return this.options;
        }
        set
        {
            this.options = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<SimpleName> Columns
    {
        // The first read allocates a list owned by this node and caches it in the field, and later
        // reads return that same instance. Items added through one read are therefore seen by the
        // next. A node that never had columns gets an empty list as soon as any code, including
        // AcceptChildren, reads this property.
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.columns ?? (this.columns = new OwnedList<SimpleName>(this)); }
    }

    [Parser.Base.Child]
    internal OwnedList<ConstraintEntry> IncludedColumns
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.includedColumns ?? (this.includedColumns = new OwnedList<ConstraintEntry>(this)); }
    }

    /// <summary>
    /// The name is looked up through StringResolver with a fixed key on every read rather than
    /// being kept on the instance.
    /// </summary>
    public override string NodeName
    {
        get { return StringResolver.GetString(-322514438); }
    }

    /// <summary>
    /// Visits Table, Source and Options in that order when they are set, then every non-null entry
    /// of Columns and IncludedColumns in list order, and last the base class's children. For
    /// example, with only Table set and Columns holding a, null, b, the visitor sees Table, a, b,
    /// then whatever the base walks. The visitor is passed by ref, so a struct visitor carries
    /// state gained from one child on to the next.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null)
        {
            visitor.Visit(Table);
        }
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (Options != null)
        {
            visitor.Visit(Options);
        }
        if (Columns != null)
        {
            foreach (SimpleName column in Columns)
            {
                if (column != null)
                    visitor.Visit(column);
            }
        }
        if (IncludedColumns != null)
        {
            foreach (ConstraintEntry column in IncludedColumns)
            {
                if (column != null)
                    visitor.Visit(column);
            }
        }
        // Runs last, so the base class's own children always follow this node's children in the
        // walk.
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Holds a target name and a source name, each with an optional alias literal, plus a condition
/// literal, a when-clauses expression and an action literal. All of these are single nullable
/// children; the node has no lists or flags.
/// </summary>
internal sealed class MergeStatement3 : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName? target;
    private QuotedStringLiteral? targetAlias;
    private SimpleName? source;
    private QuotedStringLiteral? sourceAlias;
    private QuotedStringLiteral? condition;
    private SqlExpression? whenClauses;
    private QuotedStringLiteral? action;
    public MergeStatement3(TextRange t)
        : base(t)
    {
    }

    [Parser.Base.Child]
    internal SimpleName? Target
    {
        get
        {
            return this.target;
        }
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral? TargetAlias
    {
        get
        {
            return this.targetAlias;
        }
        set
        {
            this.targetAlias = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName? Source
    {
        get
        {
            return this.source;
        }
        set
        {
            this.source = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral? SourceAlias
    {
        get
        {
            return this.sourceAlias;
        }
        set
        {
            this.sourceAlias = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral? Condition
    {
        get
        {
            return this.condition;
        }
        set
        {
            this.condition = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SqlExpression? WhenClauses
    {
        get
        {
            return this.whenClauses;
        }
        set
        {
            this.whenClauses = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral? Action
    {
        get
        {
            return this.action;
        }
        set
        {
            this.action = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322554641); }
    }

    /// <summary>
    /// Walks the seven slots in a fixed order: target, target alias, source, source alias,
    /// condition, when clauses, action. It skips any that are null and then hands over to the base
    /// class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (TargetAlias != null)
        {
            visitor.Visit(TargetAlias);
        }
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (SourceAlias != null)
        {
            visitor.Visit(SourceAlias);
        }
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }
        if (WhenClauses != null)
        {
            visitor.Visit(WhenClauses);
        }
        if (Action != null)
        {
            visitor.Visit(Action);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Derives from TableConstraintNode rather than a statement base. It combines a unique flag with
/// four single children and one lazily built Items list.
/// </summary>
internal sealed class ProcedureStatement : TableConstraintNode
{
    /// <summary>
    /// A plain flag reached only through GetUnique and SetUnique. It is false until set and is
    /// never visited.
    /// </summary>
    private bool unique;
    private OwnedList<IndexDefinition>? items;
    private FlaggedChildNode? name;
    private ForeignKeyConstraint? arguments;
    private NumericLiteral? alias;
    private PairNode? options;
    public ProcedureStatement(TextRange t)
        : base(t)
    {
    }

    internal bool GetUnique()
    {
        return this.unique;
    }

    internal void SetUnique(bool value)
    {
        this.unique = value;
    }

    [Parser.Base.Child]
    internal FlaggedChildNode? Name
    {
        get
        {
            return this.name;
        }
        set
        {
            this.name = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal ForeignKeyConstraint? Arguments
    {
        get
        {
            return this.arguments;
        }
        set
        {
            this.arguments = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal NumericLiteral? Alias
    {
        get
        {
            return this.alias;
        }
        set
        {
            this.alias = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal PairNode? Options
    {
        get
        {
            return this.options;
        }
        set
        {
            this.options = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<IndexDefinition> Items
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.items ?? (this.items = new OwnedList<IndexDefinition>(this)); }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322506766); }
    }

    /// <summary>
    /// Visits Name, Arguments, Alias and Options before the Items list, so the single children come
    /// first no matter how many items there are.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }
        if (Arguments != null)
        {
            visitor.Visit(Arguments);
        }
        if (Alias != null)
        {
            visitor.Visit(Alias);
        }
        if (Options != null)
        {
            visitor.Visit(Options);
        }
        if (Items != null)
        {
            foreach (IndexDefinition item in Items)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Holds only two lazily built lists, Statements and Variables, and no single children or flags.
/// </summary>
internal sealed class BlockStatement3 : Parser.TSQL.Base.Ast.Statement
{
    private OwnedList<SensitivityLabelNode>? statements;
    private OwnedList<FullyQualifiedNameNode>? variables;
    public BlockStatement3(TextRange t)
        : base(t)
    {
    }

    [Parser.Base.Child]
    internal OwnedList<SensitivityLabelNode> Statements
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.statements ?? (this.statements = new OwnedList<SensitivityLabelNode>(this)); }
    }

    [Parser.Base.Child]
    internal OwnedList<FullyQualifiedNameNode> Variables
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.variables ?? (this.variables = new OwnedList<FullyQualifiedNameNode>(this)); }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322550409); }
    }

    /// <summary>
    /// Walks every non-null statement entry before any variable entry. For Statements [s1, s2] and
    /// Variables [v1], the order is s1, s2, v1, then the base class. Reading either property here
    /// creates its list if it was never touched.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Statements != null)
        {
            foreach (SensitivityLabelNode statement in Statements)
            {
                if (statement != null)
                    visitor.Visit(statement);
            }
        }
        if (Variables != null)
        {
            foreach (FullyQualifiedNameNode variable in Variables)
            {
                if (variable != null)
                    visitor.Visit(variable);
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Built on AstNode rather than a statement base. It carries a distinct flag, one Source child, and
/// three lazily built lists; the Expressions list holds Parser.Teradata.Ast.Expression items.
/// </summary>
internal sealed class QueryExpression : AstNode
{
    private bool distinct;
    private OwnedList<AssignmentValueNode>? columns;
    private OwnedList<IdentifierNode>? joins;
    private OwnedList<Parser.Teradata.Ast.Expression>? expressions;
    private QualifiedNameExpression? source;
    public QueryExpression(TextRange t)
        : base(t)
    {
    }

    /// <summary>
    /// The distinct flag is reached only through this pair, and a visitor walking the children
    /// never sees it.
    /// </summary>
    internal bool GetDistinct()
    {
        return this.distinct;
    }

    internal void SetDistinct(bool value)
    {
        this.distinct = value;
    }

    [Parser.Base.Child]
    internal QualifiedNameExpression? Source
    {
        get
        {
            return this.source;
        }
        set
        {
            this.source = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<AssignmentValueNode> Columns
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.columns ?? (this.columns = new OwnedList<AssignmentValueNode>(this)); }
    }

    [Parser.Base.Child]
    internal OwnedList<IdentifierNode> Joins
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.joins ?? (this.joins = new OwnedList<IdentifierNode>(this)); }
    }

    [Parser.Base.Child]
    internal OwnedList<Parser.Teradata.Ast.Expression> Expressions
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.expressions ?? (this.expressions = new OwnedList<Parser.Teradata.Ast.Expression>(this)); }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322516743); }
    }

    /// <summary>
    /// Source is visited before the three lists, which follow in Columns, Joins, Expressions order,
    /// each skipping null entries.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (Columns != null)
        {
            foreach (AssignmentValueNode column in Columns)
            {
                if (column != null)
                    visitor.Visit(column);
            }
        }
        if (Joins != null)
        {
            foreach (IdentifierNode join in Joins)
            {
                if (join != null)
                    visitor.Visit(join);
            }
        }
        if (Expressions != null)
        {
            foreach (Parser.Teradata.Ast.Expression expression in Expressions)
            {
                if (expression != null)
                    visitor.Visit(expression);
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Carries only its text range and a resolved node name. It has no children and keeps the inherited
/// AcceptChildren.
/// </summary>
internal sealed class EmptyNode3 : AstNode
{
    public EmptyNode3(TextRange t)
        : base(t)
    {
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322557087); }
    }
}
/// <summary>
/// Pairs a GroupByClauseItemType value with up to three single children: an expression, an order
/// node and a filter node.
/// </summary>
internal sealed class GroupByItem : AstNode
{
    /// <summary>
    /// Not a child; it is set through SetItemType and read through GetItemType, and it holds the
    /// enum's default until set.
    /// </summary>
    private Parser.TSQL.Base.GroupByClauseItemType itemType;
    private SqlExpression? expression;
    private FlaggedChildListNode? order;
    private CompositeNode? filter;
    public GroupByItem(TextRange t)
        : base(t)
    {
    }

    internal Parser.TSQL.Base.GroupByClauseItemType GetItemType()
    {
        return this.itemType;
    }

    internal void SetItemType(Parser.TSQL.Base.GroupByClauseItemType value)
    {
        this.itemType = value;
    }

    [Parser.Base.Child]
    internal SqlExpression? Expression
    {
        get
        {
            return this.expression;
        }
        set
        {
            this.expression = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal FlaggedChildListNode? Order
    {
        get
        {
            return this.order;
        }
        set
        {
            this.order = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal CompositeNode? Filter
    {
        get
        {
            return this.filter;
        }
        set
        {
            this.filter = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322513037); }
    }

    /// <summary>
    /// Visits Expression, Order and Filter in that order when present; the item type plays no part
    /// in the walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        if (Order != null)
        {
            visitor.Visit(Order);
        }
        if (Filter != null)
        {
            visitor.Visit(Filter);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// The widest node here, derived from the Teradata statement base. It holds a HelpKind, a
/// ShowOtherForm value, nine include flags, five single children and three lazily built lists.
/// </summary>
internal sealed class HelpStatement : Parser.Teradata.Ast.Statement
{
    /// <summary>
    /// Each plain value has its own Get and Set pair and is independent of the others. No setter
    /// checks one value against the kind, so any combination can be stored.
    /// </summary>
    private Parser.Teradata.HelpKind kind;
    private bool includeSystem;
    private bool includeHidden;
    private bool includeTemporary;
    private bool includeDeleted;
    private bool includeDetails;
    private bool includeIndexes;
    private Parser.Teradata.ShowOtherForm showOtherForm;
    private bool includeColumns;
    private bool includeStatistics;
    private bool includeConstraints;
    /// <summary>
    /// The three lists start null and are each created on first read, owned by this node.
    /// </summary>
    private OwnedList<CollectStatisticsNode>? options;
    private OwnedList<QualifiedNameExpression>? targets;
    private OwnedList<Parser.Teradata.Ast.Expression>? expressions;
    private QualifiedNameExpression? target;
    private Parser.Teradata.Ast.Statement? statement2;
    private IdentifierNode? filter;
    private QualifiedNameExpression? owner;
    private Parser.Teradata.Ast.Expression? expression;
    public HelpStatement(TextRange t)
        : base(t)
    {
    }

    internal Parser.Teradata.HelpKind GetKind()
    {
        return this.kind;
    }

    internal void SetKind(Parser.Teradata.HelpKind value)
    {
        this.kind = value;
    }

    internal bool GetIncludeSystem()
    {
        return this.includeSystem;
    }

    internal void SetIncludeSystem(bool value)
    {
        this.includeSystem = value;
    }

    internal bool GetIncludeHidden()
    {
        return this.includeHidden;
    }

    internal void SetIncludeHidden(bool value)
    {
        this.includeHidden = value;
    }

    internal bool GetIncludeTemporary()
    {
        return this.includeTemporary;
    }

    internal void SetIncludeTemporary(bool value)
    {
        this.includeTemporary = value;
    }

    internal bool GetIncludeDeleted()
    {
        return this.includeDeleted;
    }

    internal void SetIncludeDeleted(bool value)
    {
        this.includeDeleted = value;
    }

    internal bool GetIncludeDetails()
    {
        return this.includeDetails;
    }

    internal void SetIncludeDetails(bool value)
    {
        this.includeDetails = value;
    }

    internal bool GetIncludeIndexes()
    {
        return this.includeIndexes;
    }

    internal void SetIncludeIndexes(bool value)
    {
        this.includeIndexes = value;
    }

    internal Parser.Teradata.ShowOtherForm GetShowOtherForm()
    {
        return this.showOtherForm;
    }

    internal void SetShowOtherForm(Parser.Teradata.ShowOtherForm value)
    {
        this.showOtherForm = value;
    }

    internal bool GetIncludeColumns()
    {
        return this.includeColumns;
    }

    internal void SetIncludeColumns(bool value)
    {
        this.includeColumns = value;
    }

    internal bool GetIncludeStatistics()
    {
        return this.includeStatistics;
    }

    internal void SetIncludeStatistics(bool value)
    {
        this.includeStatistics = value;
    }

    internal bool GetIncludeConstraints()
    {
        return this.includeConstraints;
    }

    internal void SetIncludeConstraints(bool value)
    {
        this.includeConstraints = value;
    }

    [Parser.Base.Child]
    internal QualifiedNameExpression? Target
    {
        get
        {
            return this.target;
        }
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Statement? Statement2
    {
        get
        {
            return this.statement2;
        }
        set
        {
            // A nested Teradata statement assigned here becomes a child of this node, like any
            // other slot.
            this.statement2 = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode? Filter
    {
        get
        {
            return this.filter;
        }
        set
        {
            this.filter = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QualifiedNameExpression? Owner
    {
        get
        {
            return this.owner;
        }
        set
        {
            this.owner = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression? Expression
    {
        get
        {
            return this.expression;
        }
        set
        {
            this.expression = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<CollectStatisticsNode> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.options ?? (this.options = new OwnedList<CollectStatisticsNode>(this)); }
    }

    [Parser.Base.Child]
    internal OwnedList<QualifiedNameExpression> Targets
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.targets ?? (this.targets = new OwnedList<QualifiedNameExpression>(this)); }
    }

    [Parser.Base.Child]
    internal OwnedList<Parser.Teradata.Ast.Expression> Expressions
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.expressions ?? (this.expressions = new OwnedList<Parser.Teradata.Ast.Expression>(this)); }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322619814); }
    }

    /// <summary>
    /// Walks the five single children in Target, Statement2, Filter, Owner, Expression order, then
    /// the Options, Targets and Expressions lists, then the base class. None of the flags or enum
    /// values is visited, so a visitor that needs them must read them from the node itself.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (Statement2 != null)
        {
            visitor.Visit(Statement2);
        }
        if (Filter != null)
        {
            visitor.Visit(Filter);
        }
        if (Owner != null)
        {
            visitor.Visit(Owner);
        }
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        // Reading Options here allocates an empty list on a node that never had options, so a walk
        // can leave list objects behind that were not there before.
        if (Options != null)
        {
            foreach (CollectStatisticsNode option in Options)
            {
                if (option != null)
                    visitor.Visit(option);
            }
        }
        if (Targets != null)
        {
            foreach (QualifiedNameExpression item in Targets)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        if (Expressions != null)
        {
            foreach (Parser.Teradata.Ast.Expression item in Expressions)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Like EmptyNode3, it holds a text range and a resolved name only, with no children of its own.
/// </summary>
internal sealed class SimpleNode2 : AstNode
{
    public SimpleNode2(TextRange t)
        : base(t)
    {
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322516926); }
    }
}
/// <summary>
/// Holds a negation flag and a left and a right name as its two children.
/// </summary>
internal sealed class ComparisonStatement : Parser.TSQL.Base.Ast.Statement
{
    /// <summary>
    /// Not a child. It only records negation and is read back through GetNegated, defaulting to
    /// false.
    /// </summary>
    private bool negated;
    private SimpleName? left;
    private SimpleName? right;
    public ComparisonStatement(TextRange t)
        : base(t)
    {
    }

    internal bool GetNegated()
    {
        return this.negated;
    }

    internal void SetNegated(bool value)
    {
        this.negated = value;
    }

    [Parser.Base.Child]
    internal SimpleName? Left
    {
        get
        {
            return this.left;
        }
        set
        {
            this.left = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName? Right
    {
        get
        {
            return this.right;
        }
        set
        {
            this.right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322556463); }
    }

    /// <summary>
    /// Left is always visited before Right, which keeps operand order for visitors that rebuild the
    /// comparison.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
        {
            visitor.Visit(Left);
        }
        if (Right != null)
        {
            visitor.Visit(Right);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Stores a retention type and a period unit as enum values, alongside two children: a Value name
/// and a Unit expression.
/// </summary>
internal sealed class TemporalRetentionClause : AstNode
{
    private Parser.TSQL.Base.RetentionType retentionType;
    private Parser.TSQL.Base.RetentionPeriodUnitType retentionPeriodUnit;
    private SimpleName? value;
    private SqlExpression? unit;
    public TemporalRetentionClause(TextRange t)
        : base(t)
    {
    }

    internal Parser.TSQL.Base.RetentionType GetRetentionType()
    {
        return this.retentionType;
    }

    internal void SetRetentionType(Parser.TSQL.Base.RetentionType value)
    {
        this.retentionType = value;
    }

    /// <summary>
    /// Kept separately from the Unit child, so setting one does not change the other.
    /// </summary>
    internal Parser.TSQL.Base.RetentionPeriodUnitType GetRetentionPeriodUnit()
    {
        return this.retentionPeriodUnit;
    }

    internal void SetRetentionPeriodUnit(Parser.TSQL.Base.RetentionPeriodUnitType value)
    {
        this.retentionPeriodUnit = value;
    }

    [Parser.Base.Child]
    internal SimpleName? Value
    {
        get
        {
            return this.value;
        }
        set
        {
            // The setter's parameter has the same name as the field, so the this. prefix is
            // required here. Without it, the assignment would write the parameter to itself and
            // leave the field unchanged.
            this.value = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SqlExpression? Unit
    {
        get
        {
            return this.unit;
        }
        set
        {
            this.unit = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322554308); }
    }

    /// <summary>
    /// Visits Value and then Unit; the two enum values are never passed to the visitor.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value != null)
        {
            visitor.Visit(Value);
        }
        if (Unit != null)
        {
            visitor.Visit(Unit);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// An abstract base that adds nothing to Parser.Teradata.Ast.Expression beyond a protected
/// constructor forwarding the text range. Only derived classes can be created.
/// </summary>
internal abstract class TeradataExpressionBase : Parser.Teradata.Ast.Expression
{
    protected TeradataExpressionBase(TextRange t)
        : base(t)
    {
    }
}
/// <summary>
/// Wraps a single Parser.Db2.Ast.Expression operand under a plain AstNode.
/// </summary>
internal sealed class ExpressionHolder : AstNode
{
    private Parser.Db2.Ast.Expression? operand;
    public ExpressionHolder(TextRange t)
        : base(t)
    {
    }

    [Parser.Base.Child]
    internal Parser.Db2.Ast.Expression? Operand
    {
        get
        {
            return this.operand;
        }
        set
        {
            this.operand = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322513928); }
    }

    /// <summary>
    /// Visits the operand if it is set, then the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null)
        {
            visitor.Visit(Operand);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// An abstract LiteralNodeBase subclass whose protected constructor passes both the text and the
/// range up unchanged.
/// </summary>
internal abstract class NamedNode : LiteralNodeBase
{
    protected NamedNode(string text, TextRange t)
        : base(text, t)
    {
    }
}
/// <summary>
/// Wraps one TSQL statement as its Body child. When a body is assigned, the inner statement's
/// parent becomes this wrapper.
/// </summary>
internal sealed class WrapperStatement3 : Parser.TSQL.Base.Ast.Statement
{
    private Parser.TSQL.Base.Ast.Statement? body;
    public WrapperStatement3(TextRange t)
        : base(t)
    {
    }

    [Parser.Base.Child]
    internal Parser.TSQL.Base.Ast.Statement? Body
    {
        get
        {
            return this.body;
        }
        set
        {
            this.body = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322543610); }
    }

    /// <summary>
    /// Body, when set, is visited before the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
        {
            visitor.Visit(Body);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Derives from the Db2 statement base and holds three flags, six single children and a Joins list.
/// It is the only node here with a conversion method.
/// </summary>
internal sealed class DeleteStatement2 : Parser.Db2.Ast.Statement
{
    /// <summary>
    /// The three flags are stored and read only through their Get and Set pairs; ToOmniDelete does
    /// not read them.
    /// </summary>
    private bool lowPriority;
    private bool quick;
    private bool ignoreErrors;
    private OwnedList<ColumnDefinitionNode8>? joins;
    private WithClauseNode2? with;
    private TableNameAliasNode? target;
    private FullSelectNode? from;
    private WhereClauseNode? where;
    private IdentifierExpression? returning;
    private TransactionIsolationNode? limit;
    public DeleteStatement2(TextRange t)
        : base(t)
    {
    }

    /// <summary>
    /// Builds a new Omni delete that covers this node's text range. It reads only Target, From,
    /// Where and With; Returning, Limit, Joins and the three flags do not affect the result. Each
    /// absent part leaves a null slot, so a node with none of them set gives a delete whose Table,
    /// AliasTableName, From, Where and With are all null.
    /// </summary>
    internal Parser.Omni.Ast.Delete ToOmniDelete()
    {
        var delete = new Parser.Omni.Ast.Delete(TextRange);

        // Stays null when there is no Target, so the table slot is left empty rather than filled
        // with an empty name.
        Parser.Omni.Ast.NameWithDescendants? table = null;
        if (Target != null)
        {
            // The name node takes Target's own range, and its name comes from converting
            // Target.TableName.
            table = new Parser.Omni.Ast.NameWithDescendants(Target.TextRange);
            table.Name = Target.TableName.ToOmniFullName();
        }
        delete.Table = table;
        // The null-conditional chain yields null when either Target or its Alias is missing, so an
        // unaliased delete gets no alias identifier.
        delete.AliasTableName = Target?.Alias?.ToOmniIdentifier();

        // The source query is not flattened. It is wrapped in three layers (derived table, table
        // reference and from-clause item), all sharing From's text range.
        Parser.Omni.Ast.FromClause? fromClause = null;
        if (From != null)
        {
            fromClause = new Parser.Omni.Ast.FromClause(From.TextRange);
            // Marks the derived table as a subquery and fills it from From.BuildSubquery, so the
            // whole source select becomes one nested query.
            var derivedTable = new Parser.Omni.Ast.DerivedTable(From.TextRange)
            {
                Type = Parser.Omni.DerivedTableType.Subquery,
                Subquery = From.BuildSubquery()
            };
            // Typed as DerivedTable to match the DerivedTable slot it fills.
            var tableReference = new Parser.Omni.Ast.TableReference(From.TextRange)
            {
                Type = Parser.Omni.TableReferenceType.DerivedTable,
                DerivedTable = derivedTable
            };
            // Always a one-element array, so a From part here never yields more than one
            // from-clause item.
            fromClause.Items = new Parser.Omni.Ast.FromClauseItem[]
            {
                new Parser.Omni.Ast.FromClauseItem(From.TextRange)
                {
                    Type = Parser.Omni.FromClauseItemType.TableReference,
                    TableReference = tableReference
                }
            };
        }
        // Null when there was no From; the result then holds only the target table and alias,
        // besides Where and With.
        delete.From = fromClause;
        // Where and With go through their own converters only when present; otherwise their slots
        // on the result stay null.
        delete.Where = Where?.ToOmniWhereClause();
        delete.With = With?.ToWithClause();
        return delete;
    }

    internal bool GetLowPriority()
    {
        return this.lowPriority;
    }

    internal void SetLowPriority(bool value)
    {
        this.lowPriority = value;
    }

    internal bool GetQuick()
    {
        return this.quick;
    }

    internal void SetQuick(bool value)
    {
        this.quick = value;
    }

    internal bool GetIgnoreErrors()
    {
        return this.ignoreErrors;
    }

    internal void SetIgnoreErrors(bool value)
    {
        this.ignoreErrors = value;
    }

    [Parser.Base.Child]
    internal WithClauseNode2? With
    {
        get
        {
            return this.with;
        }
        set
        {
            this.with = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal TableNameAliasNode? Target
    {
        get
        {
            return this.target;
        }
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal FullSelectNode? From
    {
        get
        {
            return this.from;
        }
        set
        {
            this.from = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal WhereClauseNode? Where
    {
        get
        {
            return this.where;
        }
        set
        {
            this.where = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierExpression? Returning
    {
        get
        {
            return this.returning;
        }
        set
        {
            this.returning = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal TransactionIsolationNode? Limit
    {
        get
        {
            return this.limit;
        }
        set
        {
            this.limit = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<ColumnDefinitionNode8> Joins
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.joins ?? (this.joins = new OwnedList<ColumnDefinitionNode8>(this)); }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322514164); }
    }

    /// <summary>
    /// Visits With first, then Target, From, Where, Returning and Limit, with the Joins list last.
    /// This differs from the field declaration order, where joins comes first.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (With != null)
        {
            visitor.Visit(With);
        }
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (From != null)
        {
            visitor.Visit(From);
        }
        if (Where != null)
        {
            visitor.Visit(Where);
        }
        if (Returning != null)
        {
            visitor.Visit(Returning);
        }
        if (Limit != null)
        {
            visitor.Visit(Limit);
        }
        if (Joins != null)
        {
            foreach (ColumnDefinitionNode8 join in Joins)
            {
                if (join != null)
                    visitor.Visit(join);
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Has the same shape as CreateIndexStatement2: an index type, table and source names, an option
/// node, and Columns and IncludedColumns lists.
/// </summary>
internal sealed class AlterIndexStatement2 : Parser.TSQL.Base.Ast.Statement
{
    private Parser.TSQL.Base.IndexType indexType;
    /// <summary>
    /// The two lists hold different element types, SimpleName and ConstraintEntry, so their items
    /// cannot be moved from one to the other.
    /// </summary>
    private OwnedList<SimpleName>? columns;
    private OwnedList<ConstraintEntry>? includedColumns;
    private FullyQualifiedNameNode? table;
    private FullyQualifiedNameNode? source;
    private OnOffOptionNode? options;
    public AlterIndexStatement2(TextRange t)
        : base(t)
    {
    }

    internal Parser.TSQL.Base.IndexType GetIndexType()
    {
        return this.indexType;
    }

    internal void SetIndexType(Parser.TSQL.Base.IndexType value)
    {
        this.indexType = value;
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode? Table
    {
        get
        {
            return this.table;
        }
        set
        {
            this.table = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode? Source
    {
        get
        {
            return this.source;
        }
        set
        {
            this.source = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OnOffOptionNode? Options
    {
        get
        {
            return this.options;
        }
        set
        {
            this.options = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<SimpleName> Columns
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.columns ?? (this.columns = new OwnedList<SimpleName>(this)); }
    }

    [Parser.Base.Child]
    internal OwnedList<ConstraintEntry> IncludedColumns
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.includedColumns ?? (this.includedColumns = new OwnedList<ConstraintEntry>(this)); }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322514438); }
    }

    /// <summary>
    /// Uses the same order as the other index node: the three single children, then Columns, then
    /// IncludedColumns, then the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null)
        {
            visitor.Visit(Table);
        }
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (Options != null)
        {
            visitor.Visit(Options);
        }
        if (Columns != null)
        {
            foreach (SimpleName column in Columns)
            {
                if (column != null)
                    visitor.Visit(column);
            }
        }
        if (IncludedColumns != null)
        {
            foreach (ConstraintEntry column in IncludedColumns)
            {
                if (column != null)
                    visitor.Visit(column);
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Holds a quoted-string Column, a numeric Expression and a lazily built list of quoted-string
/// Values.
/// </summary>
internal sealed class ValuesClause2 : AstNode
{
    private OwnedList<QuotedStringLiteral>? values;
    private QuotedStringLiteral? column;
    private NumericLiteral? expression;
    public ValuesClause2(TextRange t)
        : base(t)
    {
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral? Column
    {
        get
        {
            return this.column;
        }
        set
        {
            this.column = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal NumericLiteral? Expression
    {
        get
        {
            return this.expression;
        }
        set
        {
            this.expression = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<QuotedStringLiteral> Values
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.values ?? (this.values = new OwnedList<QuotedStringLiteral>(this)); }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322550469); }
    }

    /// <summary>
    /// Column and Expression come before the Values list. With both single children set and Values
    /// holding x and y, the walk is Column, Expression, x, y, then the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Column != null)
        {
            visitor.Visit(Column);
        }
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        if (Values != null)
        {
            foreach (QuotedStringLiteral item in Values)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Carries no children and no state beyond its range and resolved name, so it keeps the inherited
/// AcceptChildren.
/// </summary>
internal sealed class MarkerNode : AstNode
{
    internal MarkerNode(TextRange t)
        : base(t)
    {
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322512985); }
    }
}
/// <summary>
/// Joins a NegatableExpression on the Left with a StatementListNode on the Right.
/// </summary>
internal sealed class TableReferenceNode : AstNode
{
    private NegatableExpression? left;
    private StatementListNode? right;
    public TableReferenceNode(TextRange t)
        : base(t)
    {
    }

    [Parser.Base.Child]
    internal NegatableExpression? Left
    {
        get
        {
            return this.left;
        }
        set
        {
            this.left = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal StatementListNode? Right
    {
        get
        {
            return this.right;
        }
        set
        {
            this.right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322515054); }
    }

    /// <summary>
    /// Visits Left before Right, each only when set, then the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
        {
            visitor.Visit(Left);
        }
        if (Right != null)
        {
            visitor.Visit(Right);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Holds an exclusive flag plus a lazily built list of option names.
/// </summary>
internal sealed class OptionStatement2 : Parser.TSQL.Base.Ast.Statement
{
    private bool exclusive;
    private OwnedList<SimpleName>? options;
    public OptionStatement2(TextRange t)
        : base(t)
    {
    }

    /// <summary>
    /// The exclusive flag is read through this method, is never visited, and is false until set.
    /// </summary>
    internal bool GetExclusive()
    {
        return this.exclusive;
    }

    internal void SetExclusive(bool value)
    {
        this.exclusive = value;
    }

    [Parser.Base.Child]
    internal OwnedList<SimpleName> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get { return this.options ?? (this.options = new OwnedList<SimpleName>(this)); }
    }

    public override string NodeName
    {
        get { return StringResolver.GetString(-322537294); }
    }

    /// <summary>
    /// Walks the non-null option names in list order and then the base class; an empty list yields
    /// no visits from this node.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Options != null)
        {
            foreach (SimpleName option in Options)
            {
                if (option != null)
                    visitor.Visit(option);
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
