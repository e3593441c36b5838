/*
 * Declares syntax-tree node classes for the SQL parser and one record-like class, LabeledRange.
 * Each node keeps scalar options in plain fields behind Get/Set method pairs, and keeps child
 * nodes in [Child] properties whose setters call SetParentNode so the child points back to the
 * node holding it. Child lists live in OwnedList instances created lazily, with the node as owner.
 * AcceptChildren passes each non-null child, then each non-null list entry, to the visitor in
 * property order, and then runs AstNode's own traversal. LabeledRange has no parent links and
 * supplies value equality, hashing, cloning and deconstruction instead.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Parser.Base;

/// <summary>
/// Holds two independent boolean flags and two NamedNodeBase children. Only the children take part
/// in traversal, so a visitor learns the flags only by calling GetFirstFlag and GetSecondFlag on
/// the node itself.
/// </summary>
internal sealed class FlaggedPairNode : AstNode
{
    /// <summary>
    /// The range goes to AstNode unchanged. Both flags start false and both children start null
    /// until they are set.
    /// </summary>
    public FlaggedPairNode(TextRange range) : base(range)
    {
    }

    internal bool GetFirstFlag()
    {
        return this.firstFlag;
    }

    internal void SetFirstFlag(bool value)
    {
        this.firstFlag = value;
    }

    internal bool GetSecondFlag()
    {
        return this.secondFlag;
    }

    internal void SetSecondFlag(bool value)
    {
        this.secondFlag = value;
    }

    [Child]
    internal NamedNodeBase FirstChild
    {
        get
        {
            return this.firstChild;
        }

        set
        {
            this.firstChild = value;
            // SetParentNode is called only on the new value. Assigning null empties the slot, but
            // a child held before keeps whatever parent link it already had.
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NamedNodeBase SecondChild
    {
        get
        {
            return this.secondChild;
        }

        set
        {
            this.secondChild = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get
        {
            // The integer key is resolved through StringResolver on every read and nothing is
            // cached here, so each access repeats the lookup.
            return StringResolver.GetString(-322623469);
        }
    }

    /// <summary>
    /// Both children are visited before AstNode's own AcceptChildren runs, so anything the base
    /// traversal reaches comes after FirstChild and SecondChild. Visitors that record call order
    /// depend on this sequence.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.FirstChild != null)
        {
            visitor.Visit(this.FirstChild);
        }
        if (this.SecondChild != null)
        {
            visitor.Visit(this.SecondChild);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private bool firstFlag;
    private bool secondFlag;
    /// <summary>
    /// Backing fields for the [Child] properties. Writing them directly skips SetParentNode, so the
    /// child would not point back to this node.
    /// </summary>
    private NamedNodeBase firstChild;
    private NamedNodeBase secondChild;
}

/// <summary>
/// Carries two Db2 enum settings, logging and compacting, and no child nodes. It does not override
/// AcceptChildren, so traversing it is exactly what AstNode provides.
/// </summary>
internal sealed class LobStorageOptionsNode : AstNode
{
    public LobStorageOptionsNode(TextRange range) : base(range)
    {
    }

    internal Parser.Db2.LobOptionsLoggingType GetLoggingType()
    {
        return this.loggingType;
    }

    internal void SetLoggingType(Parser.Db2.LobOptionsLoggingType value)
    {
        this.loggingType = value;
    }

    internal Parser.Db2.LobOptionsCompactingType GetCompactingType()
    {
        return this.compactingType;
    }

    internal void SetCompactingType(Parser.Db2.LobOptionsCompactingType value)
    {
        this.compactingType = value;
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322516614);
        }
    }

    /// <summary>
    /// Both enum fields keep their default value until the matching setter is called; no
    /// constructor argument sets them.
    /// </summary>
    private Parser.Db2.LobOptionsLoggingType loggingType;
    private Parser.Db2.LobOptionsCompactingType compactingType;
}

/// <summary>
/// Groups three optional SimpleName children with two lists: SqlExpression column items and
/// SimpleName constraint items. All five are visited, the single names first.
/// </summary>
internal sealed class ColumnSetNode : AstNode
{
    public ColumnSetNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName Primary
    {
        get
        {
            return this.primary;
        }

        set
        {
            this.primary = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Secondary
    {
        get
        {
            return this.secondary;
        }

        set
        {
            this.secondary = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Tertiary
    {
        get
        {
            return this.tertiary;
        }

        set
        {
            this.tertiary = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<SqlExpression> ColumnItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            // The first read creates and stores the list and returns it in the same expression, so
            // this getter never returns null. Passing this as owner ties the list, and whatever is
            // added to it, to this node.
            return this.columnItems ?? (this.columnItems = new OwnedList<SqlExpression>(this));
        }
    }

    [Child]
    internal OwnedList<SimpleName> ConstraintItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.constraintItems ?? (this.constraintItems = new OwnedList<SimpleName>(this));
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322441362);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Primary != null)
        {
            visitor.Visit(this.Primary);
        }
        if (this.Secondary != null)
        {
            visitor.Visit(this.Secondary);
        }
        if (this.Tertiary != null)
        {
            visitor.Visit(this.Tertiary);
        }
        // ColumnItems builds its list on first read, so this check always passes. A traversal
        // therefore leaves an empty list behind on a node that had none.
        if (this.ColumnItems != null)
        {
            foreach (var item in this.ColumnItems)
            {
                // Null entries are skipped instead of being passed to the visitor, so a list may
                // hold null placeholders without breaking traversal.
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.ConstraintItems != null)
        {
            foreach (var item in this.ConstraintItems)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    /// <summary>
    /// The list fields stay null until their property is first read, which includes a call to
    /// AcceptChildren.
    /// </summary>
    private OwnedList<SqlExpression> columnItems;
    private OwnedList<SimpleName> constraintItems;
    private SimpleName primary;
    private SimpleName secondary;
    private SimpleName tertiary;
}

/// <summary>
/// A T-SQL Statement subclass wrapping a single SimpleName. Because it derives from the T-SQL
/// Statement base rather than straight from AstNode, the base.AcceptChildren call runs that base
/// type's traversal after Inner.
/// </summary>
internal sealed class WrappedStatement2 : Parser.TSQL.Base.Ast.Statement
{
    public WrappedStatement2(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName Inner
    {
        get
        {
            return this.inner;
        }

        set
        {
            this.inner = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322559595);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Inner != null)
        {
            visitor.Visit(this.Inner);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private SimpleName inner;
}

/// <summary>
/// A T-SQL statement with one boolean option, four optional single children and a list of
/// XmlIndexStatement items. The hasOption flag is stored only in its field and is never handed to a
/// visitor.
/// </summary>
internal sealed class LoopStatement : Parser.TSQL.Base.Ast.Statement
{
    public LoopStatement(TextRange range) : base(range)
    {
    }

    internal bool GetHasOption()
    {
        return this.hasOption;
    }

    internal void SetHasOption(bool value)
    {
        this.hasOption = value;
    }

    [Child]
    internal SimpleName Head
    {
        get
        {
            return this.head;
        }

        set
        {
            this.head = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode Label
    {
        get
        {
            return this.label;
        }

        set
        {
            this.label = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Condition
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

    [Child]
    internal SimpleName Step
    {
        get
        {
            return this.step;
        }

        set
        {
            this.step = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<XmlIndexStatement> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.items ?? (this.items = new OwnedList<XmlIndexStatement>(this));
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322554232);
        }
    }

    /// <summary>
    /// Visit order is Head, Label, Condition, Step, then each non-null entry of Items, then the
    /// Statement base traversal. A visitor that records the sequence of calls sees exactly this
    /// order, so reordering these blocks changes what such visitors produce.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Head != null)
        {
            visitor.Visit(this.Head);
        }
        if (this.Label != null)
        {
            visitor.Visit(this.Label);
        }
        if (this.Condition != null)
        {
            visitor.Visit(this.Condition);
        }
        if (this.Step != null)
        {
            visitor.Visit(this.Step);
        }
        if (this.Items != null)
        {
            foreach (var item in this.Items)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private bool hasOption;
    private OwnedList<XmlIndexStatement> items;
    private SimpleName head;
    private FullyQualifiedNameNode label;
    private SimpleName condition;
    private SimpleName step;
}

/// <summary>
/// Pairs two optional SimpleName children, Lower and Upper, and visits Lower first. No relation
/// between the two values is checked here, and either may be absent.
/// </summary>
internal sealed class RangePairNode : AstNode
{
    public RangePairNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName Lower
    {
        get
        {
            return this.lower;
        }

        set
        {
            this.lower = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Upper
    {
        get
        {
            return this.upper;
        }

        set
        {
            this.upper = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322572482);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Lower != null)
        {
            visitor.Visit(this.Lower);
        }
        if (this.Upper != null)
        {
            visitor.Visit(this.Upper);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private SimpleName lower;
    private SimpleName upper;
}

/// <summary>
/// A mutable holder of a label, a TextRange and a BoundReference array. Equality and hashing cover
/// all three fields plus the runtime type. It is not an AstNode, so it has no parent link, NodeName
/// or AcceptChildren.
/// </summary>
internal sealed class LabeledRange : System.IEquatable<LabeledRange>
{
    /// <summary>
    /// The array is stored as given, not copied. Later changes to its elements show through
    /// GetItems, and they do not affect equality, which compares the array only by reference.
    /// </summary>
    public LabeledRange(String name, TextRange range, BoundReference[] records)
    {
        this.label = name;
        this.range = range;
        this.items = records;
    }

    /// <summary>
    /// Copies the three fields one by one. The clone shares the same BoundReference[] instance with
    /// the original, so changing an element through either one is visible through both.
    /// </summary>
    protected LabeledRange(LabeledRange original)
    {
        this.label = original.label;
        this.range = original.range;
        this.items = original.items;
    }

    /// <summary>
    /// Always returns typeof(LabeledRange). The class is sealed, so this matches the actual type of
    /// every instance, and the type check in Equals always passes for two LabeledRange values.
    /// </summary>
    protected Type RuntimeType()
    {
        return typeof(LabeledRange);
    }

    public String GetLabel()
    {
        return this.label;
    }

    /// <summary>
    /// Hashing and equality read label, range and items. Changing any of them through a setter
    /// while the instance sits in a hash-based collection leaves it filed under its old hash code,
    /// where lookups no longer find it.
    /// </summary>
    public void SetLabel(String value)
    {
        this.label = value;
    }

    public TextRange GetRange()
    {
        return this.range;
    }

    public void SetRange(TextRange value)
    {
        this.range = value;
    }

    public BoundReference[] GetItems()
    {
        return this.items;
    }

    public void SetItems(BoundReference[] value)
    {
        this.items = value;
    }

    /// <summary>
    /// The text is the first resolved string, then the second, then the field text from
    /// AppendFields, then a space and a closing brace. AppendFields always returns true, so the
    /// space before the brace is always written.
    /// </summary>
    public override String ToString()
    {
        var builder = new StringBuilder(StringResolver.GetString(-322617764));
        builder.Append(StringResolver.GetString(-322508424));
        if (AppendFields(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }

    protected bool AppendFields(StringBuilder stringBuilder)
    {
        // Throws InsufficientExecutionStackException when too little stack is left, so a deep call
        // chain ends in a catchable exception instead of a stack overflow.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        stringBuilder.Append(StringResolver.GetString(-322509892));
        // StringBuilder.Append with a null string appends nothing, so a null label leaves only the
        // surrounding separator strings.
        stringBuilder.Append(this.GetLabel());
        stringBuilder.Append(StringResolver.GetString(-322512597));
        stringBuilder.Append(this.GetRange().ToString());
        stringBuilder.Append(StringResolver.GetString(-322617785));
        // The cast selects Append(object), which calls the array's own ToString. That gives the
        // array's type name rather than its elements, and a null array appends nothing.
        stringBuilder.Append((Object) this.GetItems());
        return true;
    }

    public static bool operator !=(LabeledRange left, LabeledRange right)
    {
        return !(left == right);
    }

    /// <summary>
    /// The same reference, including both null, gives true. Otherwise a null left gives false, and
    /// a non-null left defers to Equals, which returns false for a null right.
    /// </summary>
    public static bool operator ==(LabeledRange left, LabeledRange right)
    {
        return (Object) left == (Object) right || ((Object) left != null && left.Equals(right));
    }

    /// <summary>
    /// Combines four hashes as ((t*m + l)*m + r)*m + i, with m = -1521134295. EqualityComparer
    /// returns 0 for a null label or a null array, so if t is 1 and the other three are 0, the
    /// result is m cubed wrapped to 32 bits. The products regularly overflow and wrap in the
    /// default unchecked context. String hashes are randomized per process in .NET, so these codes
    /// differ between runs and should not be stored.
    /// </summary>
    public override Int32 GetHashCode()
    {
        return ((EqualityComparer<Type>.Default.GetHashCode(RuntimeType()) * -1521134295 + EqualityComparer<String>.Default.GetHashCode(this.label)) * -1521134295 + EqualityComparer<TextRange>.Default.GetHashCode(this.range)) * -1521134295 + EqualityComparer<BoundReference[]>.Default.GetHashCode(this.items);
    }

    public override Boolean Equals(Object obj)
    {
        return Equals(obj as LabeledRange);
    }

    public Boolean Equals(LabeledRange other)
    {
        // Checks run in this order: reference shortcut, null, runtime type, ordinal label
        // equality, range equality, then array reference equality. For example, two instances with
        // label "a", the same range and two separate arrays with identical contents compare
        // unequal.
        return (Object) this == (Object) other || ((Object) other != null && this.RuntimeType() == other.RuntimeType() && EqualityComparer<String>.Default.Equals(this.label, other.label) && EqualityComparer<TextRange>.Default.Equals(this.range, other.range) && EqualityComparer<BoundReference[]>.Default.Equals(this.items, other.items));
    }

    /// <summary>
    /// Shallow copy through the copy constructor. Label and range are carried over, and the array
    /// is shared, not duplicated.
    /// </summary>
    public LabeledRange Clone()
    {
        return new LabeledRange(this);
    }

    /// <summary>
    /// Lets callers write var (name, range, records) = value; each out value is read through the
    /// matching getter.
    /// </summary>
    public void Deconstruct(out String name, out TextRange range, out BoundReference[] records)
    {
        name = this.GetLabel();
        range = this.GetRange();
        records = this.GetItems();
    }

    private String label;
    private TextRange range;
    private BoundReference[] items;
}

/// <summary>
/// A Teradata statement with an object-kind enum, two QualifiedNameExpression children (Name, then
/// Owner) and a list of DatabaseOptions members. The kind is never visited; only the children and
/// list entries reach the visitor.
/// </summary>
internal sealed class UserObjectStatement : Parser.Teradata.Ast.Statement
{
    public UserObjectStatement(TextRange range) : base(range)
    {
    }

    internal Parser.Teradata.UserObjectKind GetKind()
    {
        return this.kind;
    }

    internal void SetKind(Parser.Teradata.UserObjectKind value)
    {
        this.kind = value;
    }

    [Child]
    internal QualifiedNameExpression Name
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

    [Child]
    internal QualifiedNameExpression Owner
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

    [Child]
    internal OwnedList<DatabaseOptions> Members
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            // The first read creates the members list with this node as owner and stores it, so
            // later reads return the same instance.
            return this.members ?? (this.members = new OwnedList<DatabaseOptions>(this));
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322620703);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Name != null)
        {
            visitor.Visit(this.Name);
        }
        if (this.Owner != null)
        {
            visitor.Visit(this.Owner);
        }
        if (this.Members != null)
        {
            foreach (var item in this.Members)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private Parser.Teradata.UserObjectKind kind;
    private OwnedList<DatabaseOptions> members;
    private QualifiedNameExpression name;
    private QualifiedNameExpression owner;
}

/// <summary>
/// A TypedNodeBase subclass joining two SqlExpression operands through a FlaggedListNode operator
/// child. Any of the three may be null, and a null one is simply not visited.
/// </summary>
internal sealed class BinaryConditionNode : TypedNodeBase
{
    public BinaryConditionNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal SqlExpression Left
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

    [Child]
    internal SqlExpression Right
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

    [Child]
    internal FlaggedListNode Operator
    {
        get
        {
            return this.operatorNode;
        }

        set
        {
            this.operatorNode = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322544922);
        }
    }

    /// <summary>
    /// Both operands are visited before the operator, then the TypedNodeBase traversal runs. A
    /// visitor that builds output from call order must account for the operator arriving last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Left != null)
        {
            visitor.Visit(this.Left);
        }
        if (this.Right != null)
        {
            visitor.Visit(this.Right);
        }
        if (this.Operator != null)
        {
            visitor.Visit(this.Operator);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private SqlExpression left;
    private SqlExpression right;
    private FlaggedListNode operatorNode;
}

/// <summary>
/// Pairs a Fabric Warehouse distribution type with a list of column names. Only the columns are
/// visited; the distribution type is read through GetDistributionType.
/// </summary>
internal sealed class DistributionNode : AstNode
{
    public DistributionNode(TextRange range) : base(range)
    {
    }

    internal Parser.TSQL.FabricWarehouse.DistributionType GetDistributionType()
    {
        return this.distributionType;
    }

    internal void SetDistributionType(Parser.TSQL.FabricWarehouse.DistributionType value)
    {
        this.distributionType = value;
    }

    [Child]
    internal OwnedList<SimpleName> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.columns ?? (this.columns = new OwnedList<SimpleName>(this));
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322488318);
        }
    }

    /// <summary>
    /// Reading Columns creates the list if it is absent, so after a traversal the node always holds
    /// a list, possibly an empty one.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Columns != null)
        {
            foreach (var item in this.Columns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private Parser.TSQL.FabricWarehouse.DistributionType distributionType;
    private OwnedList<SimpleName> columns;
}

/// <summary>
/// A SQL Server memory-table option holding an option-type enum, one OnOffOptionNode child named
/// Size and a list of PeriodDefinition options. Size is visited before the list entries.
/// </summary>
internal sealed class MemoryOptionNode : AstNode
{
    public MemoryOptionNode(TextRange range) : base(range)
    {
    }

    internal Parser.TSQL.SqlServer.MemoryTableOptionType GetOptionType()
    {
        return this.optionType;
    }

    internal void SetOptionType(Parser.TSQL.SqlServer.MemoryTableOptionType value)
    {
        this.optionType = value;
    }

    [Child]
    internal OnOffOptionNode Size
    {
        get
        {
            return this.size;
        }

        set
        {
            this.size = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<Parser.TSQL.Base.PeriodDefinition> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.options ?? (this.options = new OwnedList<Parser.TSQL.Base.PeriodDefinition>(this));
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322572522);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Size != null)
        {
            visitor.Visit(this.Size);
        }
        if (this.Options != null)
        {
            foreach (var item in this.Options)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private Parser.TSQL.SqlServer.MemoryTableOptionType optionType;
    private OwnedList<Parser.TSQL.Base.PeriodDefinition> options;
    private OnOffOptionNode size;
}

/// <summary>
/// Holds up to four children, in this order: a SimpleName column name, an ExpressionList2 data
/// type, a SetClauseNode2 collation and a RowRangeClause default value. Each is optional, and a
/// missing one is skipped during traversal.
/// </summary>
internal sealed class ColumnDefinitionNode : AstNode
{
    public ColumnDefinitionNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName ColumnName
    {
        get
        {
            return this.columnName;
        }

        set
        {
            this.columnName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ExpressionList2 DataType
    {
        get
        {
            return this.dataType;
        }

        set
        {
            this.dataType = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SetClauseNode2 Collation
    {
        get
        {
            return this.collation;
        }

        set
        {
            this.collation = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal RowRangeClause DefaultValue
    {
        get
        {
            return this.defaultValue;
        }

        set
        {
            this.defaultValue = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322546772);
        }
    }

    /// <summary>
    /// The visitor receives the children in the property order shown, so name, type, collation and
    /// default arrive in that sequence whenever they are present.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.ColumnName != null)
        {
            visitor.Visit(this.ColumnName);
        }
        if (this.DataType != null)
        {
            visitor.Visit(this.DataType);
        }
        if (this.Collation != null)
        {
            visitor.Visit(this.Collation);
        }
        if (this.DefaultValue != null)
        {
            visitor.Visit(this.DefaultValue);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private SimpleName columnName;
    private ExpressionList2 dataType;
    private SetClauseNode2 collation;
    private RowRangeClause defaultValue;
}

/// <summary>
/// Pairs a QualifiedName2 child with an ArgumentListNode2 child and visits First before Second.
/// Either may be null independently.
/// </summary>
internal sealed class PairedClauseNode2 : AstNode
{
    public PairedClauseNode2(TextRange range) : base(range)
    {
    }

    [Child]
    internal QualifiedName2 First
    {
        get
        {
            return this.first;
        }

        set
        {
            this.first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ArgumentListNode2 Second
    {
        get
        {
            return this.second;
        }

        set
        {
            this.second = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322516007);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.First != null)
        {
            visitor.Visit(this.First);
        }
        if (this.Second != null)
        {
            visitor.Visit(this.Second);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private QualifiedName2 first;
    private ArgumentListNode2 second;
}

/// <summary>
/// A statistics node with two enum settings, seven single optional children, a list of SimpleName
/// items and a list of nested StatisticsNode children. The enums are never visited; they are read
/// through GetStatisticsOption and GetSampleType.
/// </summary>
internal sealed class StatisticsNode : AstNode
{
    public StatisticsNode(TextRange range) : base(range)
    {
    }

    internal Parser.TSQL.Base.StatisticsOptionType GetStatisticsOption()
    {
        return this.statisticsOption;
    }

    internal void SetStatisticsOption(Parser.TSQL.Base.StatisticsOptionType value)
    {
        this.statisticsOption = value;
    }

    internal Parser.TSQL.Base.SampleType GetSampleType()
    {
        return this.sampleType;
    }

    internal void SetSampleType(Parser.TSQL.Base.SampleType value)
    {
        this.sampleType = value;
    }

    [Child]
    internal FullyQualifiedNameNode Name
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

    [Child]
    internal SqlExpression Primary
    {
        get
        {
            return this.primary;
        }

        set
        {
            this.primary = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Secondary
    {
        get
        {
            return this.secondary;
        }

        set
        {
            this.secondary = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode Flag
    {
        get
        {
            return this.flag;
        }

        set
        {
            this.flag = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Value
    {
        get
        {
            return this.valueExpression;
        }

        set
        {
            this.valueExpression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression ExtraValue
    {
        get
        {
            return this.extraValue;
        }

        set
        {
            this.extraValue = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Extra
    {
        get
        {
            return this.extra;
        }

        set
        {
            this.extra = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode FlagA
    {
        get
        {
            return this.flagA;
        }

        set
        {
            this.flagA = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode FlagB
    {
        get
        {
            return this.flagB;
        }

        set
        {
            this.flagB = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<SimpleName> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.items ?? (this.items = new OwnedList<SimpleName>(this));
        }
    }

    /// <summary>
    /// Holds nested StatisticsNode instances owned by this one, so statistics options can form a
    /// tree. AcceptChildren only passes each nested node to the visitor, and descending into it is
    /// up to the visitor.
    /// </summary>
    [Child]
    internal OwnedList<StatisticsNode> Children
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.children ?? (this.children = new OwnedList<StatisticsNode>(this));
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322562268);
        }
    }

    /// <summary>
    /// Order is Name, Primary, Secondary, Flag, Value, ExtraValue, Extra, FlagA, FlagB, then the
    /// Items entries, then the nested Children, then the AstNode traversal. Reading Items and
    /// Children here creates both lists if they are absent.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Name != null)
        {
            visitor.Visit(this.Name);
        }
        if (this.Primary != null)
        {
            visitor.Visit(this.Primary);
        }
        if (this.Secondary != null)
        {
            visitor.Visit(this.Secondary);
        }
        if (this.Flag != null)
        {
            visitor.Visit(this.Flag);
        }
        if (this.Value != null)
        {
            visitor.Visit(this.Value);
        }
        if (this.ExtraValue != null)
        {
            visitor.Visit(this.ExtraValue);
        }
        if (this.Extra != null)
        {
            visitor.Visit(this.Extra);
        }
        if (this.FlagA != null)
        {
            visitor.Visit(this.FlagA);
        }
        if (this.FlagB != null)
        {
            visitor.Visit(this.FlagB);
        }
        if (this.Items != null)
        {
            foreach (var item in this.Items)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.Children != null)
        {
            foreach (var item in this.Children)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    /// <summary>
    /// Eleven of these fields are optional children and may stay null; only the two lists become
    /// non-null once their properties are read.
    /// </summary>
    private Parser.TSQL.Base.StatisticsOptionType statisticsOption;
    private Parser.TSQL.Base.SampleType sampleType;
    private OwnedList<SimpleName> items;
    private OwnedList<StatisticsNode> children;
    private FullyQualifiedNameNode name;
    private SqlExpression primary;
    private SqlExpression secondary;
    private OnOffOptionNode flag;
    private SqlExpression valueExpression;
    private SqlExpression extraValue;
    private SqlExpression extra;
    private OnOffOptionNode flagA;
    private OnOffOptionNode flagB;
}

/// <summary>
/// Holds an optional SqlExpression, an optional FullyQualifiedNameNode and a list of SimpleName
/// items. It visits them in that order, with null single children and null list entries skipped.
/// </summary>
internal sealed class WithClauseNode : AstNode
{
    public WithClauseNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal SqlExpression Primary
    {
        get
        {
            return this.primary;
        }

        set
        {
            this.primary = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode Name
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

    [Child]
    internal OwnedList<SimpleName> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.items ?? (this.items = new OwnedList<SimpleName>(this));
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322543084);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Primary != null)
        {
            visitor.Visit(this.Primary);
        }
        if (this.Name != null)
        {
            visitor.Visit(this.Name);
        }
        if (this.Items != null)
        {
            foreach (var item in this.Items)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private OwnedList<SimpleName> items;
    private SqlExpression primary;
    private FullyQualifiedNameNode name;
}

/// <summary>
/// Describes one altered column: three scalar settings (nullability, alter item type and a boolean
/// flag) and eight optional children. None of the scalars are visited; only the children are passed
/// to the visitor.
/// </summary>
internal sealed class AlterColumnNode : AstNode
{
    public AlterColumnNode(TextRange range) : base(range)
    {
    }

    internal Parser.TSQL.Base.NullabilityType GetNullability()
    {
        return this.nullability;
    }

    internal void SetNullability(Parser.TSQL.Base.NullabilityType value)
    {
        this.nullability = value;
    }

    internal Parser.TSQL.Base.AlterTableColumnDefinitionItemType GetAlterItemType()
    {
        return this.alterItemType;
    }

    internal void SetAlterItemType(Parser.TSQL.Base.AlterTableColumnDefinitionItemType value)
    {
        this.alterItemType = value;
    }

    internal bool GetFlag()
    {
        return this.flag;
    }

    internal void SetFlag(bool value)
    {
        this.flag = value;
    }

    [Child]
    internal SqlExpression Column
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

    [Child]
    internal SimpleName Expression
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

    [Child]
    internal SimpleName Default
    {
        get
        {
            return this.defaultNode;
        }

        set
        {
            this.defaultNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FramePair DefaultValue
    {
        get
        {
            return this.defaultValue;
        }

        set
        {
            this.defaultValue = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral FirstBound
    {
        get
        {
            return this.firstBound;
        }

        set
        {
            this.firstBound = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral SecondBound
    {
        get
        {
            return this.secondBound;
        }

        set
        {
            this.secondBound = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode Name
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

    [Child]
    internal SimpleName Extra
    {
        get
        {
            return this.extra;
        }

        set
        {
            this.extra = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322552454);
        }
    }

    /// <summary>
    /// Visit order is Column, Expression, Default, DefaultValue, FirstBound, SecondBound, Name,
    /// Extra, then the AstNode traversal. Which children are present depends on how the node was
    /// filled in, so visitors must tolerate any subset.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Column != null)
        {
            visitor.Visit(this.Column);
        }
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        if (this.Default != null)
        {
            visitor.Visit(this.Default);
        }
        if (this.DefaultValue != null)
        {
            visitor.Visit(this.DefaultValue);
        }
        if (this.FirstBound != null)
        {
            visitor.Visit(this.FirstBound);
        }
        if (this.SecondBound != null)
        {
            visitor.Visit(this.SecondBound);
        }
        if (this.Name != null)
        {
            visitor.Visit(this.Name);
        }
        if (this.Extra != null)
        {
            visitor.Visit(this.Extra);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    /// <summary>
    /// The enum fields and the flag keep their defaults until the matching setter runs. The
    /// constructor sets only the range in the base class.
    /// </summary>
    private Parser.TSQL.Base.NullabilityType nullability;
    private Parser.TSQL.Base.AlterTableColumnDefinitionItemType alterItemType;
    private bool flag;
    private SqlExpression column;
    private SimpleName expression;
    private SimpleName defaultNode;
    private FramePair defaultValue;
    private QuotedStringLiteral firstBound;
    private QuotedStringLiteral secondBound;
    private FullyQualifiedNameNode name;
    private SimpleName extra;
}

/// <summary>
/// A leaf node holding one OnOffType value. It adds no children and does not override
/// AcceptChildren, so a visitor reaches it as a single node and reads the value through GetOnOff.
/// </summary>
internal sealed class OnOffOptionNode : AstNode
{
    public OnOffOptionNode(TextRange range) : base(range)
    {
    }

    internal Parser.TSQL.Base.OnOffType GetOnOff()
    {
        return this.onOff;
    }

    internal void SetOnOff(Parser.TSQL.Base.OnOffType value)
    {
        this.onOff = value;
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322539905);
        }
    }

    private Parser.TSQL.Base.OnOffType onOff;
}

/// <summary>
/// Pairs an external resource pool item type with up to three SqlExpression values, visited First,
/// Second, Third. The item type is never visited and does not change which children are walked.
/// </summary>
internal sealed class ResourcePoolItemNode2 : AstNode
{
    public ResourcePoolItemNode2(TextRange range) : base(range)
    {
    }

    internal Parser.TSQL.Base.ExternalResourcePoolItemType GetItemType()
    {
        return this.itemType;
    }

    internal void SetItemType(Parser.TSQL.Base.ExternalResourcePoolItemType value)
    {
        this.itemType = value;
    }

    [Child]
    internal SqlExpression First
    {
        get
        {
            return this.first;
        }

        set
        {
            this.first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Second
    {
        get
        {
            return this.second;
        }

        set
        {
            this.second = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Third
    {
        get
        {
            return this.third;
        }

        set
        {
            this.third = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322558597);
        }
    }

    /// <summary>
    /// Traversal is the same for every item type: only null checks decide which of the three
    /// expressions reach the visitor.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.First != null)
        {
            visitor.Visit(this.First);
        }
        if (this.Second != null)
        {
            visitor.Visit(this.Second);
        }
        if (this.Third != null)
        {
            visitor.Visit(this.Third);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private Parser.TSQL.Base.ExternalResourcePoolItemType itemType;
    private SqlExpression first;
    private SqlExpression second;
    private SqlExpression third;
}

/// <summary>
/// Wraps a single list of IdentifierExpression items with no other state. Reading Items, including
/// inside AcceptChildren, creates the list on first use, and null entries are skipped during
/// traversal.
/// </summary>
internal sealed class ItemListNode2 : AstNode
{
    public ItemListNode2(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<IdentifierExpression> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return this.items ?? (this.items = new OwnedList<IdentifierExpression>(this));
        }
    }

    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322516581);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Items != null)
        {
            foreach (var item in this.Items)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }

    private OwnedList<IdentifierExpression> items;
}
