/*
 * Defines syntax-tree nodes that hold their children in typed slots and lists, plus one standalone
 * value record that is compared and hashed field by field. Every child setter stores the value
 * and, when it is not null, makes this node its parent, so a tree built through these properties
 * stays linked upward. List-valued children live in owned lists that are created on first access
 * with the node as owner. AcceptChildren hands a visitor each non-null single child in a fixed
 * order, then each non-null list entry, and finally defers to the base class, so base children
 * always come last. Flags and enum fields are plain state and are never visited.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

/// <summary>
/// Compound statement with seven optional slots and a list of pair entries. Visit order is Head,
/// Middle, Tail, Condition, Predicate, Fallback, Epilogue, then Items, whatever order the fields
/// are declared in.
/// </summary>
internal sealed class CompoundStatement10 : Parser.Db2.Ast.Statement
{
    /// <summary>
    /// Backing field for Items; it stays null until Items is first read.
    /// </summary>
    private OwnedList<PairNode4> _items;
    private IdentifierExpression _head;
    private IdentifierExpression _middle;
    private IdentifierExpression _tail;
    private IdentifierExpression _condition;
    /// <summary>
    /// This is the only slot typed as a string literal rather than an identifier expression.
    /// </summary>
    private StringLiteralNode _predicate;
    private IdentifierExpression _fallback;
    private IdentifierExpression _epilogue;

    public CompoundStatement10(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// Assigning null only clears the slot. A non-null value is reparented to this statement before
    /// any later visit reaches it.
    /// </summary>
    [Child]
    internal IdentifierExpression Head
    {
        get => _head;
        set
        {
            _head = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression Middle
    {
        get => _middle;
        set
        {
            _middle = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression Tail
    {
        get => _tail;
        set
        {
            _tail = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteralNode Predicate
    {
        get => _predicate;
        set
        {
            _predicate = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression Fallback
    {
        get => _fallback;
        set
        {
            _fallback = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression Epilogue
    {
        get => _epilogue;
        set
        {
            _epilogue = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// There is no setter, so callers add to the returned list instead of replacing it. The
    /// null-coalescing assignment builds the list once with this node as owner, and later reads
    /// return that same instance.
    /// </summary>
    [Child]
    internal OwnedList<PairNode4> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new(this);
    }

    /// <summary>
    /// The display name is looked up in the shared string table by key, so nodes that share a key
    /// show the same name.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322514794);

    /// <summary>
    /// Reading Items here allocates an empty list on a node that never had entries, so one visit is
    /// enough to make _items non-null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
        {
            visitor.Visit(Head);
        }
        if (Middle != null)
        {
            visitor.Visit(Middle);
        }
        if (Tail != null)
        {
            visitor.Visit(Tail);
        }
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }
        if (Predicate != null)
        {
            visitor.Visit(Predicate);
        }
        if (Fallback != null)
        {
            visitor.Visit(Fallback);
        }
        if (Epilogue != null)
        {
            visitor.Visit(Epilogue);
        }
        // Entries go to the visitor in list order, and null entries are skipped rather than passed
        // on.
        foreach (var item in Items)
        {
            if (item != null)
            {
                visitor.Visit(item);
            }
        }
        // Base-class children are visited after all of this node's own, so a visitor always sees
        // them last.
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Teradata statement with no children or state of its own; only its display name sets it apart.
/// </summary>
internal sealed class EmptyStatement7 : Parser.Teradata.Ast.Statement
{
    public EmptyStatement7(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322512348);
}

/// <summary>
/// Real-number literal that keeps its source text and converts it to a double on demand, so the
/// text is parsed again on every AsDouble or Evaluate call.
/// </summary>
internal sealed class DoubleLiteral : TextExpression, IRealLiteral, ILiteral, IEvaluatable
{
    internal DoubleLiteral(string value, TextRange textRange) : base(value, textRange) { }

    /// <summary>
    /// A null input gives a null result, so callers can map an optional literal without a check.
    /// Otherwise the text and range are taken from the other literal.
    /// </summary>
    internal static DoubleLiteral FromOmni(Parser.Omni.Ast.RealLiteral literal)
    {
        if (literal == null)
        {
            return null;
        }
        // The range is reused unchanged, so the new literal points at the same source span.
        return new DoubleLiteral(literal.ValueText, literal.TextRange);
    }

    /// <summary>
    /// Builds a fresh literal from the stored text and the same range on each call, so two calls
    /// return distinct objects.
    /// </summary>
    private Parser.Omni.Ast.RealLiteral ToOmni()
    {
        return new Parser.Omni.Ast.RealLiteral(GetName(), TextRange);
    }

    public override Parser.Omni.Ast.Expression AsOmniExpression() => ToOmni();

    /// <summary>
    /// Returns the parsed value boxed as an object.
    /// </summary>
    public override object Evaluate() => AsDouble();

    /// <summary>
    /// Parsing is handed to Util.Helper.AsDoubleSafe over a span of the stored text, so no
    /// substring is allocated here.
    /// </summary>
    public double AsDouble() => Util.Helper.AsDoubleSafe(GetName().AsSpan());

    public override string NodeName => StringResolver.GetString(-322515755);
}

/// <summary>
/// Query-like node carrying two independent flags, four optional single children and two lists. It
/// visits Source, Filter, Limit and Offset, then Columns, then Orders.
/// </summary>
internal sealed class FlaggedQuery : AstNode
{
    /// <summary>
    /// The two flags are stored separately, and nothing here stops IsDistinct and IsAll from both
    /// being true.
    /// </summary>
    private bool _isDistinct;
    private bool _isAll;
    private OwnedList<ChildPairNode> _columns;
    private OwnedList<RoutineCharacteristicClause> _orders;
    private IdentifierExpression _source;
    private QualifiedName2 _filter;
    private DataTypeNode _limit;
    private IdentifierExpression _offset;

    public FlaggedQuery(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// The flags use getter and setter methods rather than properties, and they take no part in
    /// visiting.
    /// </summary>
    internal bool IsDistinct() => _isDistinct;

    internal void SetDistinct(bool value) => _isDistinct = value;

    internal bool IsAll() => _isAll;

    internal void SetAll(bool value) => _isAll = value;

    [Child]
    internal IdentifierExpression Source
    {
        get => _source;
        set
        {
            _source = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedName2 Filter
    {
        get => _filter;
        set
        {
            _filter = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DataTypeNode Limit
    {
        get => _limit;
        set
        {
            _limit = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression Offset
    {
        get => _offset;
        set
        {
            _offset = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ChildPairNode> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new(this);
    }

    [Child]
    internal OwnedList<RoutineCharacteristicClause> Orders
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _orders ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322516979);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (Filter != null)
        {
            visitor.Visit(Filter);
        }
        if (Limit != null)
        {
            visitor.Visit(Limit);
        }
        if (Offset != null)
        {
            visitor.Visit(Offset);
        }
        // Every Columns entry is visited before any Orders entry, so a collecting visitor sees all
        // columns first.
        foreach (var column in Columns)
        {
            if (column != null)
            {
                visitor.Visit(column);
            }
        }
        foreach (var order in Orders)
        {
            if (order != null)
            {
                visitor.Visit(order);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Behaves like DoubleLiteral but is built on a named node base and parses GetText rather than
/// GetName. It converts to the Omni real literal of its text.
/// </summary>
internal sealed class FloatLiteral : NamedNodeBase, IRealLiteral, ILiteral, IEvaluatable
{
    internal FloatLiteral(string value, TextRange textRange) : base(value, textRange) { }

    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.RealLiteral(GetText(), TextRange);

    public override object Evaluate() => AsDouble();

    public double AsDouble() => Util.Helper.AsDoubleSafe(GetText().AsSpan());

    /// <summary>
    /// Uses the same string key as DoubleLiteral, so both literal kinds report the same display
    /// name.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322515755);
}

/// <summary>
/// Abstract base for constraint nodes. It holds the constraint kind and an optional Check child,
/// and defines no NodeName, which is left to subclasses.
/// </summary>
internal abstract class ConstraintNode5 : AstNode
{
    /// <summary>
    /// Enum value that is read and written only through the method pair below and is never visited.
    /// </summary>
    private Parser.Db2.ConstraintType _constraintType;
    private QualifiedName2 _check;

    protected ConstraintNode5(TextRange textRange) : base(textRange) { }

    [Child]
    internal QualifiedName2 Check
    {
        get => _check;
        set
        {
            _check = value;
            value?.SetParentNode(this);
        }
    }

    internal Parser.Db2.ConstraintType GetConstraintType() => _constraintType;

    internal void SetConstraintType(Parser.Db2.ConstraintType value) => _constraintType = value;

    /// <summary>
    /// A subclass that overrides this must call it, or Check will not be visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Check != null)
        {
            visitor.Visit(Check);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// T-SQL statement that wraps a single optional name child.
/// </summary>
internal sealed class WrappedStatement9 : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _inner;

    public WrappedStatement9(TextRange textRange) : base(textRange) { }

    [Child]
    internal SimpleName Inner
    {
        get => _inner;
        set
        {
            _inner = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322559644);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null)
        {
            visitor.Visit(Inner);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Teradata statement with no children; like EmptyStatement7, it differs only in its display name.
/// </summary>
internal sealed class NoOpStatement2 : Parser.Teradata.Ast.Statement
{
    public NoOpStatement2(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322516082);
}

/// <summary>
/// Holds at most one identifier expression. When Value is unset, a visit reaches only the base
/// children.
/// </summary>
internal sealed class ExpressionHolder3 : AstNode
{
    private IdentifierExpression _value;

    public ExpressionHolder3(TextRange textRange) : base(textRange) { }

    [Child]
    internal IdentifierExpression Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322514967);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value != null)
        {
            visitor.Visit(Value);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Pair of SQL expressions visited First and then Second. Either one may be null and is then
/// skipped.
/// </summary>
internal sealed class PairNode11 : AstNode
{
    private SqlExpression _first;
    private SqlExpression _second;

    public PairNode11(TextRange textRange) : base(textRange) { }

    [Child]
    internal SqlExpression First
    {
        get => _first;
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322562636);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
        {
            visitor.Visit(First);
        }
        if (Second != null)
        {
            visitor.Visit(Second);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Permission entry that pairs a permission kind with a list of grantee names. The kind is never
/// visited; the grantees are visited in list order.
/// </summary>
internal sealed class PermissionNode : AstNode
{
    private Parser.TSQL.Base.PermissionType _permission;
    private OwnedList<SimpleName> _grantees;

    public PermissionNode(TextRange textRange) : base(textRange) { }

    internal Parser.TSQL.Base.PermissionType GetPermission() => _permission;

    internal void SetPermission(Parser.TSQL.Base.PermissionType value) => _permission = value;

    [Child]
    internal OwnedList<SimpleName> Grantees
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _grantees ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322542726);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        foreach (var grantee in Grantees)
        {
            if (grantee != null)
            {
                visitor.Visit(grantee);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Leaf node with no fields beyond its range; its display name is its only content.
/// </summary>
internal sealed class PlaceholderNode10 : AstNode
{
    public PlaceholderNode10(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322557267);
}

/// <summary>
/// Node with an optional identifier header followed by a list of routine transform entries. The
/// header is visited before any entry.
/// </summary>
internal sealed class ListHolderNode : AstNode
{
    private OwnedList<RoutineTransformNode> _entries;
    private IdentifierNode _header;

    public ListHolderNode(TextRange textRange) : base(textRange) { }

    [Child]
    internal IdentifierNode Header
    {
        get => _header;
        set
        {
            _header = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<RoutineTransformNode> Entries
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _entries ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322623258);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Header != null)
        {
            visitor.Visit(Header);
        }
        foreach (var entry in Entries)
        {
            if (entry != null)
            {
                visitor.Visit(entry);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Plain value record, not a tree node: setting Name reparents nothing, and no visitor is involved.
/// Equality, hashing and deconstruction cover the same five fields, while ordering looks only at
/// the name.
/// </summary>
internal sealed class BindingRecord : IComparable<BindingRecord>, IEquatable<BindingRecord>
{
    private SimpleName _name;
    /// <summary>
    /// Readonly field, so after construction it can change only through the init accessor in an
    /// object initializer.
    /// </summary>
    private readonly DataTypeSpec _dataType;
    private SqlExpression[] _arguments;
    private TextRange _span;
    private bool _isOptional;

    /// <summary>
    /// isOptional defaults to false. The arguments array is stored exactly as given, not copied.
    /// </summary>
    public BindingRecord(SimpleName name, DataTypeSpec dataType, SqlExpression[] arguments, TextRange span, bool isOptional = false)
    {
        _name = name;
        _dataType = dataType;
        _arguments = arguments;
        _span = span;
        _isOptional = isOptional;
    }

    /// <summary>
    /// Copy constructor behind Clone. It copies references, so the clone shares the original's name
    /// object and arguments array.
    /// </summary>
    private BindingRecord(BindingRecord original)
    {
        _name = original._name;
        _dataType = original._dataType;
        _arguments = original._arguments;
        _span = original._span;
        _isOptional = original._isOptional;
    }

    /// <summary>
    /// Always returns typeof(BindingRecord). Because the class is sealed, the type test in Equals
    /// passes for every non-null other record.
    /// </summary>
    private Type GetRecordType() => typeof(BindingRecord);

    public SimpleName GetName() => _name;

    public void SetName(SimpleName value) => _name = value;

    public DataTypeSpec DataType
    {
        get => _dataType;
        init => _dataType = value;
    }

    public SqlExpression[] GetArguments() => _arguments;

    public void SetArguments(SqlExpression[] value) => _arguments = value;

    public TextRange GetSpan() => _span;

    public void SetSpan(TextRange value) => _span = value;

    public bool IsOptional() => _isOptional;

    public void SetOptional(bool value) => _isOptional = value;

    /// <summary>
    /// Delegates to the CompareTo of the name's FullName2, passing the other record's name as an
    /// object. A null other returns 1, so any record sorts after null.
    /// </summary>
    public int CompareTo(BindingRecord other)
    {
        if (other != null)
        {
            return GetName().FullName2.CompareTo((object)other.GetName());
        }
        return 1;
    }

    /// <summary>
    /// The output is two resolved prefix strings, then the labelled fields, one space and a closing
    /// brace.
    /// </summary>
    public override string ToString()
    {
        var builder = new StringBuilder(StringResolver.GetString(-322617661));
        builder.Append(StringResolver.GetString(-322508424));
        // AppendFields always returns true, so the space before the closing brace is always
        // written.
        if (AppendFields(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }

    /// <summary>
    /// Writes each field after its resolved label in a fixed order: name, data type, arguments,
    /// span, then the optional flag.
    /// </summary>
    private bool AppendFields(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack when nested
        // field ToString calls recurse too deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.GetString(-322617615));
        builder.Append((object)GetName());
        builder.Append(StringResolver.GetString(-322617826));
        builder.Append((object)DataType);
        builder.Append(StringResolver.GetString(-322617846));
        builder.Append((object)GetArguments());
        builder.Append(StringResolver.GetString(-322512597));
        builder.Append(GetSpan().ToString());
        builder.Append(StringResolver.GetString(-322617803));
        builder.Append(IsOptional().ToString());
        return true;
    }

    /// <summary>
    /// Defined in terms of ==, so the two operators can never agree.
    /// </summary>
    public static bool operator !=(BindingRecord left, BindingRecord right) => !(left == right);

    /// <summary>
    /// Two nulls are equal through ReferenceEquals, and a null left with a non-null right is
    /// unequal. A non-null left defers to Equals, which handles a null right itself.
    /// </summary>
    public static bool operator ==(BindingRecord left, BindingRecord right)
    {
        return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
    }

    /// <summary>
    /// Folds the type hash and the five field hashes with the multiplier -1521134295, in the same
    /// order that Equals compares them, so equal records hash equally. In the default unchecked
    /// context, int overflow wraps silently.
    /// </summary>
    public override int GetHashCode()
    {
        return ((((EqualityComparer<Type>.Default.GetHashCode(GetRecordType()) * -1521134295
            + EqualityComparer<SimpleName>.Default.GetHashCode(_name)) * -1521134295
            + EqualityComparer<DataTypeSpec>.Default.GetHashCode(_dataType)) * -1521134295
            + EqualityComparer<SqlExpression[]>.Default.GetHashCode(_arguments)) * -1521134295
            + EqualityComparer<TextRange>.Default.GetHashCode(_span)) * -1521134295
            + EqualityComparer<bool>.Default.GetHashCode(_isOptional);
    }

    /// <summary>
    /// Anything that is not a BindingRecord, including null, becomes null through the as cast and
    /// so compares unequal.
    /// </summary>
    public override bool Equals(object obj) => Equals(obj as BindingRecord);

    /// <summary>
    /// The arguments array goes through the default comparer, which compares arrays by reference.
    /// Two records holding separate arrays of the same expressions are unequal, while a clone,
    /// which shares the array, is equal.
    /// </summary>
    public bool Equals(BindingRecord other)
    {
        return ReferenceEquals(this, other)
            || (other is not null
                && GetRecordType() == other.GetRecordType()
                && EqualityComparer<SimpleName>.Default.Equals(_name, other._name)
                && EqualityComparer<DataTypeSpec>.Default.Equals(_dataType, other._dataType)
                && EqualityComparer<SqlExpression[]>.Default.Equals(_arguments, other._arguments)
                && EqualityComparer<TextRange>.Default.Equals(_span, other._span)
                && EqualityComparer<bool>.Default.Equals(_isOptional, other._isOptional));
    }

    /// <summary>
    /// Shallow copy: a clone equals its original until a field is set on either one.
    /// </summary>
    public BindingRecord Clone() => new BindingRecord(this);

    /// <summary>
    /// Lets callers unpack a record as (name, dataType, arguments, span, isOptional), in
    /// constructor order.
    /// </summary>
    public void Deconstruct(out SimpleName name, out DataTypeSpec dataType, out SqlExpression[] arguments, out TextRange span, out bool isOptional)
    {
        name = GetName();
        dataType = DataType;
        arguments = GetArguments();
        span = GetSpan();
        isOptional = IsOptional();
    }
}

/// <summary>
/// Leaf node that carries only a DB2 duration kind, which is state and is never visited.
/// </summary>
internal sealed class IntervalNode2 : AstNode
{
    private Parser.Db2.DurationType _duration;

    public IntervalNode2(TextRange textRange) : base(textRange) { }

    internal Parser.Db2.DurationType GetDuration() => _duration;

    internal void SetDuration(Parser.Db2.DurationType value) => _duration = value;

    public override string NodeName => StringResolver.GetString(-322514279);
}

/// <summary>
/// Node with optional leading and trailing identifier expressions and a list of parts. Both single
/// slots are visited before any part, so Trailing reaches a visitor ahead of every part.
/// </summary>
internal sealed class CompositeNode2 : AstNode
{
    private OwnedList<IdentifierExpression> _parts;
    private IdentifierExpression _leading;
    private IdentifierExpression _trailing;

    public CompositeNode2(TextRange textRange) : base(textRange) { }

    [Child]
    internal IdentifierExpression Leading
    {
        get => _leading;
        set
        {
            _leading = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression Trailing
    {
        get => _trailing;
        set
        {
            _trailing = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<IdentifierExpression> Parts
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _parts ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322518999);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Leading != null)
        {
            visitor.Visit(Leading);
        }
        if (Trailing != null)
        {
            visitor.Visit(Trailing);
        }
        foreach (var part in Parts)
        {
            if (part != null)
            {
                visitor.Visit(part);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// T-SQL statement with one optional qualified name and a list of key-provider clauses, visited in
/// that order.
/// </summary>
internal sealed class ClauseNode3 : Parser.TSQL.Base.Ast.Statement
{
    private OwnedList<KeyProviderNode> _clauses;
    private FullyQualifiedNameNode _clause;

    public ClauseNode3(TextRange textRange) : base(textRange) { }

    [Child]
    internal FullyQualifiedNameNode Clause
    {
        get => _clause;
        set
        {
            _clause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<KeyProviderNode> Clauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _clauses ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322559804);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Clause != null)
        {
            visitor.Visit(Clause);
        }
        foreach (var clause in Clauses)
        {
            if (clause != null)
            {
                visitor.Visit(clause);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Teradata node with four unrelated flags, two optional expressions and a list of
/// between-expression entries. Only the expressions and the list are visited.
/// </summary>
internal sealed class OptionsNode2 : AstNode
{
    private bool _flagOne;
    private bool _flagTwo;
    private bool _flagThree;
    private bool _flagFour;
    private OwnedList<BetweenExpressionNode2> _items;
    private Parser.Teradata.Ast.Expression _first;
    private Parser.Teradata.Ast.Expression _second;

    public OptionsNode2(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// Each flag is a bare bool that is set independently; none is derived from the children.
    /// </summary>
    internal bool FlagOne() => _flagOne;

    internal void SetFlagOne(bool value) => _flagOne = value;

    internal bool FlagTwo() => _flagTwo;

    internal void SetFlagTwo(bool value) => _flagTwo = value;

    internal bool FlagThree() => _flagThree;

    internal void SetFlagThree(bool value) => _flagThree = value;

    internal bool FlagFour() => _flagFour;

    internal void SetFlagFour(bool value) => _flagFour = value;

    [Child]
    internal Parser.Teradata.Ast.Expression First
    {
        get => _first;
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Teradata.Ast.Expression Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<BetweenExpressionNode2> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322543492);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
        {
            visitor.Visit(First);
        }
        if (Second != null)
        {
            visitor.Visit(Second);
        }
        foreach (var item in Items)
        {
            if (item != null)
            {
                visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Teradata expression that wraps one optional operand. A visit goes to the operand first and then
/// to the base.
/// </summary>
internal sealed class WrapperExpression : Parser.Teradata.Ast.Expression
{
    private Parser.Teradata.Ast.Expression _operand;

    public WrapperExpression(TextRange textRange) : base(textRange) { }

    [Child]
    internal Parser.Teradata.Ast.Expression Operand
    {
        get => _operand;
        set
        {
            _operand = value;
            value?.SetParentNode(this);
        }
    }

    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.NotExpression(TextRange)
    {
        Expression = Operand?.AsOmniExpression(),
    };

    public override string NodeName => StringResolver.GetString(-322516906);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null)
        {
            visitor.Visit(Operand);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Bound pair visited Lower and then Upper. Nothing here ties one bound to the other, so either may
/// be missing.
/// </summary>
internal sealed class RangeNode3 : AstNode
{
    private SqlExpression _lower;
    private SqlExpression _upper;

    public RangeNode3(TextRange textRange) : base(textRange) { }

    [Child]
    internal SqlExpression Lower
    {
        get => _lower;
        set
        {
            _lower = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Upper
    {
        get => _upper;
        set
        {
            _upper = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322557775);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Lower != null)
        {
            visitor.Visit(Lower);
        }
        if (Upper != null)
        {
            visitor.Visit(Upper);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Join entry that pairs a join kind with a query expression source. Only the source is visited.
/// </summary>
internal sealed class JoinClause2 : AstNode
{
    private Parser.TSQL.Base.QueryJoinType _joinType;
    private QueryExpressionNode _source;

    public JoinClause2(TextRange textRange) : base(textRange) { }

    internal Parser.TSQL.Base.QueryJoinType GetJoinType() => _joinType;

    internal void SetJoinType(Parser.TSQL.Base.QueryJoinType value) => _joinType = value;

    [Child]
    internal QueryExpressionNode Source
    {
        get => _source;
        set
        {
            _source = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Requires Source to be set: the call goes straight to Source.GetBodyNodes(), so a clause
    /// without a source throws NullReferenceException.
    /// </summary>
    internal IEnumerable<FullyQualifiedNameNode> EnumerateRows() => Source.GetBodyNodes();

    /// <summary>
    /// Builds a clause with an empty range. The source goes through the property setter in the
    /// object initializer, so it is reparented to the new clause before the join kind is set.
    /// </summary>
    internal static JoinClause2 Create(QueryExpressionNode source, Parser.TSQL.Base.QueryJoinType joinType)
    {
        var clause = new JoinClause2(TextRange.Empty) { Source = source };
        clause.SetJoinType(joinType);
        return clause;
    }

    public override string NodeName => StringResolver.GetString(-322560436);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// T-SQL search-property alteration that holds an alter kind and up to three literal children,
/// visited Target, Property, Option.
/// </summary>
internal sealed class SearchPropertyAlter : AstNode
{
    private Parser.TSQL.Base.AlterSearchPropertyListAddItemType _alterType;
    private QuotedStringLiteral _target;
    private NumericLiteral _property;
    private QuotedStringLiteral _option;

    public SearchPropertyAlter(TextRange textRange) : base(textRange) { }

    internal Parser.TSQL.Base.AlterSearchPropertyListAddItemType GetAlterType() => _alterType;

    internal void SetAlterType(Parser.TSQL.Base.AlterSearchPropertyListAddItemType value) => _alterType = value;

    [Child]
    internal QuotedStringLiteral Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral Property
    {
        get => _property;
        set
        {
            _property = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Option
    {
        get => _option;
        set
        {
            _option = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322553208);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (Property != null)
        {
            visitor.Visit(Property);
        }
        if (Option != null)
        {
            visitor.Visit(Option);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds five optional DB2 expressions in numbered slots and visits them strictly from one to five.
/// Empty slots are skipped, so the visit sequence alone does not show which slot a node came from.
/// </summary>
internal sealed class FivePartExpression : AstNode
{
    private Parser.Db2.Ast.Expression _operandOne;
    private Parser.Db2.Ast.Expression _operandTwo;
    private Parser.Db2.Ast.Expression _operandThree;
    private Parser.Db2.Ast.Expression _operandFour;
    private Parser.Db2.Ast.Expression _operandFive;

    internal FivePartExpression(TextRange textRange) : base(textRange) { }

    [Child]
    internal Parser.Db2.Ast.Expression OperandOne
    {
        get => _operandOne;
        set
        {
            _operandOne = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Db2.Ast.Expression OperandTwo
    {
        get => _operandTwo;
        set
        {
            _operandTwo = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Db2.Ast.Expression OperandThree
    {
        get => _operandThree;
        set
        {
            _operandThree = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Db2.Ast.Expression OperandFour
    {
        get => _operandFour;
        set
        {
            _operandFour = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Db2.Ast.Expression OperandFive
    {
        get => _operandFive;
        set
        {
            _operandFive = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322513377);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OperandOne != null)
        {
            visitor.Visit(OperandOne);
        }
        if (OperandTwo != null)
        {
            visitor.Visit(OperandTwo);
        }
        if (OperandThree != null)
        {
            visitor.Visit(OperandThree);
        }
        if (OperandFour != null)
        {
            visitor.Visit(OperandFour);
        }
        if (OperandFive != null)
        {
            visitor.Visit(OperandFive);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// T-SQL commit statement with a commit kind, an optional name and an optional on/off option. The
/// kind is not visited, and the name is visited before the option.
/// </summary>
internal sealed class CommitTransaction : Parser.TSQL.Base.Ast.Statement
{
    private Parser.TSQL.Base.CommitTranType _tranType;
    private SimpleName _name;
    private OnOffOptionNode _option;

    public CommitTransaction(TextRange textRange) : base(textRange) { }

    internal Parser.TSQL.Base.CommitTranType GetTranType() => _tranType;

    internal void SetTranType(Parser.TSQL.Base.CommitTranType value) => _tranType = value;

    [Child]
    internal SimpleName Name
    {
        get => _name;
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode Option
    {
        get => _option;
        set
        {
            _option = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322532235);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }
        if (Option != null)
        {
            visitor.Visit(Option);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// T-SQL transaction statement with two optional names and an option, visited First, Second, then
/// Option.
/// </summary>
internal sealed class TransactionStatement : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _first;
    private SimpleName _second;
    private OnOffOptionNode _option;

    public TransactionStatement(TextRange textRange) : base(textRange) { }

    [Child]
    internal SimpleName First
    {
        get => _first;
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode Option
    {
        get => _option;
        set
        {
            _option = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322552846);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
        {
            visitor.Visit(First);
        }
        if (Second != null)
        {
            visitor.Visit(Second);
        }
        if (Option != null)
        {
            visitor.Visit(Option);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Node with two flags and three optional children. It visits Left, Middle and Right and leaves the
/// flags out.
/// </summary>
internal sealed class FlaggedTriple : AstNode
{
    private bool _isEnabled;
    private bool _isForced;
    private IdentifierNode _left;
    private DataTypeNode2 _middle;
    private IdentifierNode _right;

    public FlaggedTriple(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// The two flags are independent; nothing here stops IsEnabled and IsForced from both being
    /// true.
    /// </summary>
    internal bool IsEnabled() => _isEnabled;

    internal void SetEnabled(bool value) => _isEnabled = value;

    internal bool IsForced() => _isForced;

    internal void SetForced(bool value) => _isForced = value;

    [Child]
    internal IdentifierNode Left
    {
        get => _left;
        set
        {
            _left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DataTypeNode2 Middle
    {
        get => _middle;
        set
        {
            _middle = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode Right
    {
        get => _right;
        set
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322620274);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
        {
            visitor.Visit(Left);
        }
        if (Middle != null)
        {
            visitor.Visit(Middle);
        }
        if (Right != null)
        {
            visitor.Visit(Right);
        }
        base.AcceptChildren(ref visitor);
    }
}
