/*
 * Defines tree nodes that each hold a fixed set of single child slots and lazily created child
 * lists, plus one value type that pairs an expression with a text span. Each single-child setter
 * stores the node and then calls SetParentNode on it with the owner, and each list is built with
 * the owner passed in, so every child is tied to the node that holds it. AcceptChildren visits the
 * single slots in a fixed order, then each list entry by entry while skipping null entries, and
 * finally calls the base traversal. BetweenPredicate can also turn itself into an Omni
 * BetweenExpression, and SpannedReference gives value equality over its node and span.
 */
using Parser.Base;
using Parser.TSQL.Base;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

internal sealed class ColumnList2 : AstNode
{
    /// <summary>
    /// Stays null until Columns is first read, so a node whose list is never touched allocates no
    /// list.
    /// </summary>
    private OwnedList<GroupByClauseNode>? _columns;

    public ColumnList2(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<GroupByClauseNode> Columns
    {
        // The null-coalescing assignment builds the list on first access and returns that same
        // instance afterwards, passing this node as the list's owner.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new OwnedList<GroupByClauseNode>(this);
    }

    public override String NodeName => StringResolver.GetString(-322513081);

    /// <summary>
    /// Reading Columns here creates the list if it did not exist yet, so after a traversal even an
    /// untouched node holds an empty list. Null entries are skipped rather than passed to the
    /// visitor, and the base traversal runs last, so any base-class children come after the
    /// columns.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Columns != null)
        {
            foreach (GroupByClauseNode child in Columns)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class ExecuteOptionsNode : AstNode
{
    /// <summary>
    /// Plain enum value, not a child: it is never visited and keeps the enum's default value until
    /// SetOptionType is called.
    /// </summary>
    private ExecuteOptionType _optionType;
    private OwnedList<ResultSetsDefinition>? _options;

    public ExecuteOptionsNode(TextRange range) : base(range)
    {
    }

    internal ExecuteOptionType GetOptionType()
    {
        return _optionType;
    }

    internal void SetOptionType(ExecuteOptionType optionType)
    {
        _optionType = optionType;
    }

    [Child]
    internal OwnedList<ResultSetsDefinition> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _options ??= new OwnedList<ResultSetsDefinition>(this);
    }

    public override String NodeName => StringResolver.GetString(-322559459);

    /// <summary>
    /// Visits each non-null ResultSetsDefinition in list order and then the base children; the
    /// option type plays no part in the traversal.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Options != null)
        {
            foreach (ResultSetsDefinition child in Options)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class RangeClause : AstNode
{
    private OwnedList<PlaceholderNode4>? _ranges;
    private SimpleName? _start;
    private SimpleName? _end;

    public RangeClause(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? Start
    {
        get => _start;
        // Storing null only empties the slot and calls nothing on the node that was there before,
        // so that node keeps whatever parent link it already had.
        set { _start = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName? End
    {
        get => _end;
        set { _end = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<PlaceholderNode4> Ranges
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _ranges ??= new OwnedList<PlaceholderNode4>(this);
    }

    public override String NodeName => StringResolver.GetString(-322557929);

    /// <summary>
    /// The order is fixed by the code: Start, then End, then every non-null Ranges entry, then the
    /// base children. A visitor therefore sees both bounds before any list item.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Start != null)
        {
            visitor.Visit(Start);
        }
        if (End != null)
        {
            visitor.Visit(End);
        }
        if (Ranges != null)
        {
            foreach (PlaceholderNode4 child in Ranges)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class AssignmentNode : AstNode
{
    private QualifiedNameExpression? _column;
    private Parser.Teradata.Ast.Expression? _value;

    public AssignmentNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal QualifiedNameExpression? Column
    {
        get => _column;
        set { _column = value; value?.SetParentNode(this); }
    }

    [Child]
    internal Parser.Teradata.Ast.Expression? Value
    {
        get => _value;
        set { _value = value; value?.SetParentNode(this); }
    }

    public override String NodeName => StringResolver.GetString(-322620209);

    /// <summary>
    /// Column is visited before Value, so a visitor sees the assignment target before the
    /// expression assigned to it.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Column != null)
        {
            visitor.Visit(Column);
        }
        if (Value != null)
        {
            visitor.Visit(Value);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class ComparisonNode : AstNode
{
    private QuotedStringLiteral? _left;
    private QuotedStringLiteral? _right;
    private FullyQualifiedNameNode? _operator;

    public ComparisonNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal QuotedStringLiteral? Left
    {
        get => _left;
        set { _left = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral? Right
    {
        get => _right;
        set { _right = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FullyQualifiedNameNode? Operator
    {
        get => _operator;
        set { _operator = value; value?.SetParentNode(this); }
    }

    public override String NodeName => StringResolver.GetString(-322543186);

    /// <summary>
    /// Operator is visited after both operands, so a visitor receives Left, Right, Operator rather
    /// than infix order.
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
        if (Operator != null)
        {
            visitor.Visit(Operator);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Derives from PairStatement rather than AstNode, so the closing base.AcceptChildren call runs
/// whatever traversal PairStatement provides, after the hints.
/// </summary>
internal sealed class TableHintList : PairStatement
{
    private OwnedList<SchemaElementStatement>? _hints;

    public TableHintList(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<SchemaElementStatement> Hints
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _hints ??= new OwnedList<SchemaElementStatement>(this);
    }

    public override String NodeName => StringResolver.GetString(-322514562);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Hints != null)
        {
            foreach (SchemaElementStatement child in Hints)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Mutable pair of an expression and its span with value semantics: two instances are equal when
/// their contract type, node and span are equal under the default comparers.
/// </summary>
internal sealed class SpannedReference : IEquatable<SpannedReference>
{
    /// <summary>
    /// Both fields feed Equals and GetHashCode. Changing them through SetNode or SetSpan while the
    /// instance is a dictionary key or set member leaves it stored under its old hash, so lookups
    /// for it then fail.
    /// </summary>
    private SqlExpression _node;
    private TextRange _span;

    public SpannedReference(SqlExpression node, TextRange span)
    {
        _node = node;
        _span = span;
    }

    /// <summary>
    /// Used only by Clone; it copies both fields as they are, and the node itself is not cloned.
    /// </summary>
    private SpannedReference(SpannedReference original)
    {
        _node = original._node;
        _span = original._span;
    }

    /// <summary>
    /// Fixed type token that seeds the hash and is compared in Equals; the class is sealed, so the
    /// comparison always matches when the other instance is non-null.
    /// </summary>
    private Type GetContractType()
    {
        return typeof(SpannedReference);
    }

    public SqlExpression GetNode()
    {
        return _node;
    }

    public void SetNode(SqlExpression node)
    {
        _node = node;
    }

    public TextRange GetSpan()
    {
        return _span;
    }

    public void SetSpan(TextRange span)
    {
        _span = span;
    }

    /// <summary>
    /// Builds the text as a resolved prefix, a resolved opener, the members, a space and a closing
    /// brace. AppendMembers always returns true, so the space is always written.
    /// </summary>
    public override String ToString()
    {
        StringBuilder builder = new StringBuilder(StringResolver.GetString(-322595987));
        builder.Append(StringResolver.GetString(-322508424));
        if (AppendMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }

    private Boolean AppendMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException when the stack is nearly used up, instead of
        // overflowing, if formatting the node recurses deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.GetString(-322596202));
        // StringBuilder.Append(object) writes the node's ToString result, and writes nothing when
        // the node is null.
        builder.Append(GetNode());
        builder.Append(StringResolver.GetString(-322512597));
        builder.Append(GetSpan().ToString());
        return true;
    }

    public static Boolean operator !=(SpannedReference left, SpannedReference right)
    {
        return !(left == right);
    }

    /// <summary>
    /// The reference check covers the case where both sides are null; otherwise a null left side
    /// gives false, and a non-null left side defers to Equals, which returns false for a null right
    /// side.
    /// </summary>
    public static Boolean operator ==(SpannedReference left, SpannedReference right)
    {
        return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
    }

    /// <summary>
    /// Combines three hashes as (hType * -1521134295 + hNode) * -1521134295 + hSpan, wrapping on
    /// overflow in the default unchecked context. For example, hType 0, hNode 2 and hSpan 3 give 2
    /// * -1521134295 = -3042268590, which wraps to 1252698706, and adding 3 gives 1252698709.
    /// </summary>
    public override Int32 GetHashCode()
    {
        return (EqualityComparer<Type>.Default.GetHashCode(GetContractType()) * -1521134295
            + EqualityComparer<SqlExpression>.Default.GetHashCode(_node)) * -1521134295
            + EqualityComparer<TextRange>.Default.GetHashCode(_span);
    }

    public override Boolean Equals(Object? obj)
    {
        return Equals(obj as SpannedReference);
    }

    /// <summary>
    /// Uses the same three parts as GetHashCode, so equal instances always hash alike; the
    /// reference check short-circuits comparing an instance with itself.
    /// </summary>
    public Boolean Equals(SpannedReference? other)
    {
        return ReferenceEquals(this, other)
            || (other is not null
                && GetContractType() == other.GetContractType()
                && EqualityComparer<SqlExpression>.Default.Equals(_node, other._node)
                && EqualityComparer<TextRange>.Default.Equals(_span, other._span));
    }

    /// <summary>
    /// Returns a new instance that is equal to this one but separate from it, so calling SetNode or
    /// SetSpan on the clone leaves the original unchanged.
    /// </summary>
    public SpannedReference Clone()
    {
        return new SpannedReference(this);
    }

    /// <summary>
    /// Lets callers write var (node, span) = reference; both values come through the getters.
    /// </summary>
    public void Deconstruct(out SqlExpression node, out TextRange span)
    {
        node = GetNode();
        span = GetSpan();
    }
}

internal sealed class ListNode : AstNode
{
    private OwnedList<KeyValueNode>? _items;
    private ColumnListNode3? _head;

    public ListNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal ColumnListNode3? Head
    {
        get => _head;
        set { _head = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// Items is traversed after Head, in list order, with null entries skipped.
    /// </summary>
    [Child]
    internal OwnedList<KeyValueNode> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<KeyValueNode>(this);
    }

    /// <summary>
    /// Builds a node with no source position, because its range is TextRange.Empty. The items are
    /// added in array order through the list that is created with this node as owner.
    /// </summary>
    internal static ListNode Create(KeyValueNode[] items)
    {
        ListNode node = new ListNode(TextRange.Empty);
        node.Items.AddRange(items);
        return node;
    }

    public override String NodeName => StringResolver.GetString(-322518509);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
        {
            visitor.Visit(Head);
        }
        if (Items != null)
        {
            foreach (KeyValueNode child in Items)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class DatabaseOptionNode : AstNode
{
    /// <summary>
    /// Option kind is stored as a plain value and is not visited; it holds the enum default until
    /// SetOptionKind is called.
    /// </summary>
    private Parser.TSQL.FabricWarehouse.FabricWarehouseDatabaseOptionType _optionKind;
    private NumericLiteral? _value;
    private QuotedStringLiteral? _first;
    private QuotedStringLiteral? _second;

    public DatabaseOptionNode(TextRange range) : base(range)
    {
    }

    internal Parser.TSQL.FabricWarehouse.FabricWarehouseDatabaseOptionType GetOptionKind()
    {
        return _optionKind;
    }

    internal void SetOptionKind(Parser.TSQL.FabricWarehouse.FabricWarehouseDatabaseOptionType optionKind)
    {
        _optionKind = optionKind;
    }

    [Child]
    internal NumericLiteral? Value
    {
        get => _value;
        set { _value = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral? First
    {
        get => _first;
        set { _first = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral? Second
    {
        get => _second;
        set { _second = value; value?.SetParentNode(this); }
    }

    public override String NodeName => StringResolver.GetString(-322484747);

    /// <summary>
    /// Visits Value, then First, then Second, skipping any that are null, then the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value != null)
        {
            visitor.Visit(Value);
        }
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

internal sealed class BetweenPredicate : Parser.Teradata.Ast.Expression
{
    /// <summary>
    /// Negation flag, outside the child traversal; it is false until SetNegated(true) is called and
    /// is copied into the Omni node on conversion.
    /// </summary>
    private Boolean _negated;
    private Parser.Teradata.Ast.Expression? _testExpression;
    private Parser.Teradata.Ast.Expression? _lowerBound;
    private Parser.Teradata.Ast.Expression? _upperBound;

    public BetweenPredicate(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Builds a new Omni BetweenExpression with this node's range, converting each operand through
    /// its own AsOmniExpression. All three operands must be set first, because each one is
    /// dereferenced directly. For example, x NOT BETWEEN 1 AND 5 gives Expression x, Negated true,
    /// LeftExpression 1 and RightExpression 5.
    /// </summary>
    internal Parser.Omni.Ast.BetweenExpression ToOmniBetween()
    {
        return new Parser.Omni.Ast.BetweenExpression(TextRange)
        {
            Expression = TestExpression.AsOmniExpression(),
            Negated = IsNegated(),
            LeftExpression = LowerBound.AsOmniExpression(),
            RightExpression = UpperBound.AsOmniExpression()
        };
    }

    /// <summary>
    /// Sends generic conversion through ToOmniBetween, so a caller holding only the base Expression
    /// type still gets a BetweenExpression.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression()
    {
        return ToOmniBetween();
    }

    internal Boolean IsNegated()
    {
        return _negated;
    }

    internal void SetNegated(Boolean negated)
    {
        _negated = negated;
    }

    [Child]
    internal Parser.Teradata.Ast.Expression? TestExpression
    {
        get => _testExpression;
        set { _testExpression = value; value?.SetParentNode(this); }
    }

    [Child]
    internal Parser.Teradata.Ast.Expression? LowerBound
    {
        get => _lowerBound;
        set { _lowerBound = value; value?.SetParentNode(this); }
    }

    [Child]
    internal Parser.Teradata.Ast.Expression? UpperBound
    {
        get => _upperBound;
        set { _upperBound = value; value?.SetParentNode(this); }
    }

    public override String NodeName => StringResolver.GetString(-322511677);

    /// <summary>
    /// Visits the tested expression first, then the lower bound, then the upper bound, matching the
    /// operand order of BETWEEN.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TestExpression != null)
        {
            visitor.Visit(TestExpression);
        }
        if (LowerBound != null)
        {
            visitor.Visit(LowerBound);
        }
        if (UpperBound != null)
        {
            visitor.Visit(UpperBound);
        }
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Has no child slots, so its traversal is entirely the base class's and it only reports its node
/// name.
/// </summary>
internal sealed class EmptyNode2 : AstNode
{
    public EmptyNode2(TextRange range) : base(range)
    {
    }

    public override String NodeName => StringResolver.GetString(-322515809);
}

internal sealed class UpdateAssignment : AstNode
{
    private SimpleName? _target;
    private DataTypeReference? _value;
    private QuotedStringLiteral? _condition;

    public UpdateAssignment(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal DataTypeReference? Value
    {
        get => _value;
        set { _value = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral? Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    public override String NodeName => StringResolver.GetString(-322563333);

    /// <summary>
    /// Visits Target, Value, then Condition, skipping null slots, then the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (Value != null)
        {
            visitor.Visit(Value);
        }
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }
        base.AcceptChildren(ref visitor);
    }
}
