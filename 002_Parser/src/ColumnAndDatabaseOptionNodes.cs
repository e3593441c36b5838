/*
 * Defines parse-tree nodes that hold column definitions, ordering keys, grant items, DELETE, SET
 * and FOR statements, bounds and database options. Each node keeps single children in fields whose
 * setters make the node the child's parent, and keeps repeated children in an OwnedList that is
 * created, owned by the node, on first read. AcceptChildren passes every non-null child to the
 * visitor in a fixed order and then calls the base class, so one traversal reaches the whole
 * subtree. OrderByItem, DeleteStatement3, SetStatement2, DefaultExpr and ForLoopStatement2 also
 * convert themselves into Omni nodes, reading their children through the same properties the
 * visitor uses.
 */
using System;
using System.Linq;

/// <summary>
/// Holds only a list of ExpressionListNode children, and that list is its whole state apart from
/// the text range passed to the base class.
/// </summary>
internal sealed class ItemListNode9 : Parser.Base.AstNode
{
    /// <summary>
    /// Stays null until Items is first read, so a node that never touches its list allocates
    /// nothing.
    /// </summary>
    private Parser.Base.OwnedList<ExpressionListNode> items;

    public ItemListNode9(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<ExpressionListNode> Items
    {
        // The getter runs on every traversal and on every add, so it is kept to a null test and a
        // return.
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            // On the first read an empty OwnedList is created with this node as owner and stored;
            // later reads return that same instance, so the property never yields null and callers
            // can add to it directly.
            return items ?? (items = new Parser.Base.OwnedList<ExpressionListNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            // The display name is looked up from StringResolver by a fixed key on every read and
            // is not cached in the node.
            return StringResolver.GetString(-322514536);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Items creates the list on demand, so this test always passes; visiting a fresh node
        // therefore leaves an empty list behind.
        if (Items != null)
        {
            foreach (ExpressionListNode item in Items)
            {
                // Null entries in the list are skipped instead of being handed to the visitor.
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        // The node's own children are visited first, then the base class. Because the visitor is
        // passed by ref, any state a struct visitor changes carries over into the base call and
        // back to the caller.
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Adds only its own NodeName; every operand and all other behaviour come from
/// TeradataBinaryExpression.
/// </summary>
internal sealed class NamedNode2 : Parser.TSQL.Base.TeradataBinaryExpression
{

    public NamedNode2(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322516808);
        }
    }
}
/// <summary>
/// A leaf with no fields and no children, so AcceptChildren is inherited unchanged. Only the text
/// range and the name set it apart.
/// </summary>
internal sealed class EmptyNode7 : Parser.Base.AstNode
{

    public EmptyNode7(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322557112);
        }
    }
}
/// <summary>
/// Three optional QuotedStringLiteral children in fixed slots; any of them may be null, and they
/// are visited as First, Second, Third.
/// </summary>
internal sealed class TripleChildNode3 : Parser.Base.AstNode
{
    private QuotedStringLiteral first;
    private QuotedStringLiteral second;
    private QuotedStringLiteral third;

    public TripleChildNode3(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    [Parser.Base.Child]
    internal QuotedStringLiteral First
    {
        get
        {
            return first;
        }
        set
        {
            first = value;
            // Only the incoming value is re-parented to this node. Assigning null empties the slot
            // without a SetParentNode call.
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal QuotedStringLiteral Second
    {
        get
        {
            return second;
        }
        set
        {
            second = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal QuotedStringLiteral Third
    {
        get
        {
            return third;
        }
        set
        {
            third = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322563204);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Each slot is tested on its own, so a node with only Third set still visits Third and
        // skips the two empty slots.
        if (First != null)
        {
            visitor.Visit(First);
        }
        if (Second != null)
        {
            visitor.Visit(Second);
        }
        if (Third != null)
        {
            visitor.Visit(Third);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// A statement node whose only child is a SimpleName; deriving from the TSQL Statement base lets it
/// appear wherever a statement is expected.
/// </summary>
internal sealed class StatementHolderNode : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName inner;

    public StatementHolderNode(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    [Parser.Base.Child]
    internal SimpleName Inner
    {
        get
        {
            return inner;
        }
        set
        {
            inner = value;
            // The same assign-then-parent pattern as the other child setters: the field is written
            // first, then a non-null value gets this node as parent.
            value?.SetParentNode(this);
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322556108);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null)
        {
            visitor.Visit(Inner);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Column-level node. Scalar flags use Get/Set methods, single children use parent-setting
/// properties, and the constraint and option entries live in two lazily created lists. The
/// constraint type itself is held by the ColumnConstraintNode base and set through
/// SetConstraintType.
/// </summary>
internal sealed class ColumnDefinition2 : ColumnConstraintNode
{
    /// <summary>
    /// False until SetNullable runs; Create sets it from its isNullable argument.
    /// </summary>
    private bool nullable;
    /// <summary>
    /// Holds the enum's default value until SetKeyClusteredType is called.
    /// </summary>
    private Parser.TSQL.Base.KeyClusteredType keyClusteredType;
    /// <summary>
    /// False unless SetPrimaryKey is called; Create leaves it false.
    /// </summary>
    private bool primaryKey;
    private Parser.Base.OwnedList<ConstraintEntry> constraints;
    private Parser.Base.OwnedList<IndexDefinition> options;
    private FlaggedChildNode dataType;
    private SimpleName defaultValue;
    private ForeignKeyConstraint identity;
    private NumericLiteral check;
    private SimpleName computedExpression;
    private SimpleName computedValue;
    private NumericLiteral rangeCheck;

    public ColumnDefinition2(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    /// <summary>
    /// The Get/Set pairs store values without checks, so any mix of flags is accepted, for example
    /// PrimaryKey true together with Nullable true.
    /// </summary>
    internal bool GetNullable()
    {
        return nullable;
    }
    internal void SetNullable(bool value)
    {
        nullable = value;
    }
    internal Parser.TSQL.Base.KeyClusteredType GetKeyClusteredType()
    {
        return keyClusteredType;
    }
    internal void SetKeyClusteredType(Parser.TSQL.Base.KeyClusteredType value)
    {
        keyClusteredType = value;
    }
    internal bool GetPrimaryKey()
    {
        return primaryKey;
    }
    internal void SetPrimaryKey(bool value)
    {
        primaryKey = value;
    }
    [Parser.Base.Child]
    internal FlaggedChildNode DataType
    {
        get
        {
            return dataType;
        }
        set
        {
            dataType = value;
            // The data type child is parented here like every other single child, so a visitor
            // reaching it can walk back up to the column.
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SimpleName DefaultValue
    {
        get
        {
            return defaultValue;
        }
        set
        {
            defaultValue = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal ForeignKeyConstraint Identity
    {
        get
        {
            return identity;
        }
        set
        {
            identity = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal NumericLiteral Check
    {
        get
        {
            return check;
        }
        set
        {
            check = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SimpleName ComputedExpression
    {
        get
        {
            return computedExpression;
        }
        set
        {
            computedExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SimpleName ComputedValue
    {
        get
        {
            return computedValue;
        }
        set
        {
            computedValue = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal NumericLiteral RangeCheck
    {
        get
        {
            return rangeCheck;
        }
        set
        {
            rangeCheck = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Repeated constraint entries; the getter creates the list on first read, like Options below.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<ConstraintEntry> Constraints
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return constraints ?? (constraints = new Parser.Base.OwnedList<ConstraintEntry>(this));
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<IndexDefinition> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return options ?? (options = new Parser.Base.OwnedList<IndexDefinition>(this));
        }
    }
    /// <summary>
    /// Builds a column that has no source position: only the constraint type and nullability are
    /// set, every child is null and both lists stay unallocated until read. Example: Create(t,
    /// true) gives GetNullable() true, GetPrimaryKey() false and DataType null.
    /// </summary>
    internal static ColumnDefinition2 Create(Parser.TSQL.Base.ColumnConstraintType constraintType, bool isNullable)
    {
        // TextRange.Empty is used because there is no parsed text behind this node.
        var column = new ColumnDefinition2(Parser.Base.TextRange.Empty);
        // SetConstraintType is inherited from ColumnConstraintNode, so the value lands in
        // base-class state.
        column.SetConstraintType(constraintType);
        column.SetNullable(isNullable);
        return column;
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322532115);
        }
    }
    /// <summary>
    /// Visit order is DataType, DefaultValue, Identity, Check, ComputedExpression, ComputedValue,
    /// RangeCheck, then each constraint, then each option, and last the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DataType != null)
        {
            visitor.Visit(DataType);
        }
        if (DefaultValue != null)
        {
            visitor.Visit(DefaultValue);
        }
        if (Identity != null)
        {
            visitor.Visit(Identity);
        }
        if (Check != null)
        {
            visitor.Visit(Check);
        }
        if (ComputedExpression != null)
        {
            visitor.Visit(ComputedExpression);
        }
        if (ComputedValue != null)
        {
            visitor.Visit(ComputedValue);
        }
        if (RangeCheck != null)
        {
            visitor.Visit(RangeCheck);
        }
        // Reading Constraints allocates the list if needed, so this test and the Options test
        // below always pass.
        if (Constraints != null)
        {
            foreach (ConstraintEntry constraint in Constraints)
            {
                if (constraint != null)
                {
                    visitor.Visit(constraint);
                }
            }
        }
        if (Options != null)
        {
            foreach (IndexDefinition option in Options)
            {
                if (option != null)
                {
                    visitor.Visit(option);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// One ordering key with a direction. It converts to and from an Omni DescendableExpression, which
/// holds an array of expressions, while this node keeps exactly one.
/// </summary>
internal sealed class OrderByItem : Parser.Base.AstNode
{
    /// <summary>
    /// False unless SetDescending runs, either directly or from the Omni constructor.
    /// </summary>
    private bool descending;
    private Parser.Db2.Ast.Expression expression;

    /// <summary>
    /// Chains to the text-range constructor first so the base node is set up, then checks the
    /// expression count. Example: an Omni node with two expressions throws ArgumentException; one
    /// with a single expression copies Descending and converts Expressions[0] through
    /// FromOmniExpression.
    /// </summary>
    internal OrderByItem(Parser.Omni.Ast.DescendableExpression omni) : this(omni.TextRange)
    {
        // Zero expressions also throws, so Expressions[0] below is always in range.
        if (omni.Expressions.Length != 1)
        {
            // Both the message and the parameter name come from StringResolver keys.
            throw new System.ArgumentException(StringResolver.GetString(-322516179), StringResolver.GetString(-322516156));
        }
        SetDescending(omni.Descending);
        // Going through the Expression setter makes the converted expression a child of this node.
        Expression = Parser.Db2.Ast.Expression.FromOmniExpression(omni.Expressions[0]);
    }
    public OrderByItem(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    /// <summary>
    /// Builds a new DescendableExpression with this node's text range, a one-element Expressions
    /// array and the stored direction. The result passes the single-expression check in the Omni
    /// constructor, so a convert-back-and-forth keeps one key. Expression is dereferenced here and
    /// must be set.
    /// </summary>
    internal Parser.Omni.Ast.DescendableExpression ToOmni()
    {
        var result = new Parser.Omni.Ast.DescendableExpression(TextRange);
        result.Expressions = new Parser.Omni.Ast.Expression[] { Expression.AsOmniExpression() };
        result.Descending = GetDescending();
        return result;
    }
    internal bool GetDescending()
    {
        return descending;
    }
    internal void SetDescending(bool value)
    {
        descending = value;
    }
    /// <summary>
    /// Typed as a Db2 expression, which supplies both FromOmniExpression and AsOmniExpression for
    /// the two conversions above.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Db2.Ast.Expression Expression
    {
        get
        {
            return expression;
        }
        set
        {
            expression = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322516101);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Pairs an authorization type, held as a plain value, with a principal name held as a child node;
/// only the principal is visited.
/// </summary>
internal sealed class GrantItem : Parser.Base.AstNode
{
    private Parser.Db2.GrantAuthorizationItemType authorizationType;
    private QualifiedName2 principal;

    public GrantItem(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    internal Parser.Db2.GrantAuthorizationItemType GetAuthorizationType()
    {
        return authorizationType;
    }
    internal void SetAuthorizationType(Parser.Db2.GrantAuthorizationItemType value)
    {
        // Stored without checks; the value is not used anywhere else in this node.
        authorizationType = value;
    }
    [Parser.Base.Child]
    internal QualifiedName2 Principal
    {
        get
        {
            return principal;
        }
        set
        {
            principal = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322513102);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Principal != null)
        {
            visitor.Visit(Principal);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Teradata DELETE statement with three flags, an object kind, a target table with an optional
/// alias, an optional WHERE, a modifier and a list of extra from-items. ToOmniDelete turns one
/// supported shape of it into an Omni Delete.
/// </summary>
internal sealed class DeleteStatement3 : Parser.Teradata.Ast.Statement
{
    /// <summary>
    /// The three flags are separate bools; nothing here keeps them mutually exclusive.
    /// </summary>
    private bool isSingle;
    private bool isMultiple;
    private bool isPartial;
    /// <summary>
    /// Only the default value ObjectKind.Invalid (no object kind) can be converted by ToOmniDelete.
    /// </summary>
    private Parser.Teradata.ObjectKind kind;
    private Parser.Base.OwnedList<FromItem> fromItems;
    private AliasDeclaration table;
    private WrappedExpression2 whereClause;
    private QualifiedNameExpression modifier;

    public DeleteStatement3(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    /// <summary>
    /// Handles only the default object kind (Invalid) with a named target table; any other case throws
    /// NotImplementedException before any Omni node is built. Example: Kind Invalid, a table with an
    /// alias name, no from-items and no WHERE gives a Delete whose From and Where are both null.
    /// </summary>
    internal Parser.Omni.Ast.Delete ToOmniDelete()
    {
        // Table?.AliasName short-circuits, so a missing Table also leads to the throw rather than
        // a NullReferenceException; after this test Table and AliasName are known to be non-null
        // for the initializer.
        if (GetKind() != Parser.Teradata.ObjectKind.Invalid || Table?.AliasName == null)
        {
            throw new NotImplementedException(StringResolver.GetString(-322620002));
        }
        // The table name is wrapped in NameWithDescendants with the table's range; the alias comes
        // from AliasValue?.ToOmniIdentifier() and is null when there is no alias value. From is built only when
        // there is at least one from-item. Where.Expression is read without a test, so a Where
        // node must carry an expression.
        return new Parser.Omni.Ast.Delete(TextRange)
        {
            Table = new Parser.Omni.Ast.NameWithDescendants(Table.TextRange)
            {
                Name = Table.AliasName.ToOmniFullName(),
            },
            AliasTableName = Table.AliasValue?.ToOmniIdentifier(),
            From = FromItems.Count > 0 ? BuildFromClause() : null,
            Where = Where == null ? null : new Parser.Omni.Ast.WhereClause(Where.TextRange)
            {
                Type = Parser.Omni.WhereType.Expression,
                Expression = Where.Expression.AsOmniExpression(),
            },
        };
    }
    /// <summary>
    /// Maps each from-item one to one, in list order, to a TableReference FromClauseItem with the
    /// item's own range and the result of its BuildTableReference; the clause takes the whole
    /// statement's range. Example: two from-items give an Items array of length two.
    /// </summary>
    private Parser.Omni.Ast.FromClause BuildFromClause()
    {
        return new Parser.Omni.Ast.FromClause(TextRange)
        {
            Items = FromItems.Select(a => new Parser.Omni.Ast.FromClauseItem(a.TextRange)
            {
                Type = Parser.Omni.FromClauseItemType.TableReference,
                TableReference = a.BuildTableReference(),
            }).ToArray(),
        };
    }
    internal bool GetIsSingle()
    {
        return isSingle;
    }
    internal void SetIsSingle(bool value)
    {
        isSingle = value;
    }
    internal bool GetIsMultiple()
    {
        return isMultiple;
    }
    internal void SetIsMultiple(bool value)
    {
        isMultiple = value;
    }
    internal bool GetIsPartial()
    {
        return isPartial;
    }
    internal void SetIsPartial(bool value)
    {
        isPartial = value;
    }
    internal Parser.Teradata.ObjectKind GetKind()
    {
        return kind;
    }
    internal void SetKind(Parser.Teradata.ObjectKind value)
    {
        kind = value;
    }
    [Parser.Base.Child]
    internal AliasDeclaration Table
    {
        get
        {
            return table;
        }
        set
        {
            table = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// The Where property wraps the whereClause field; ToOmniDelete reads it through this property.
    /// </summary>
    [Parser.Base.Child]
    internal WrappedExpression2 Where
    {
        get
        {
            return whereClause;
        }
        set
        {
            whereClause = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal QualifiedNameExpression Modifier
    {
        get
        {
            return modifier;
        }
        set
        {
            modifier = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<FromItem> FromItems
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            // Creating the list on first read means FromItems.Count in ToOmniDelete never meets a
            // null list.
            return fromItems ?? (fromItems = new Parser.Base.OwnedList<FromItem>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322514164);
        }
    }
    /// <summary>
    /// Fixed visit order: Table, Where, Modifier, then every non-null from-item, then the base
    /// class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null)
        {
            visitor.Visit(Table);
        }
        if (Where != null)
        {
            visitor.Visit(Where);
        }
        if (Modifier != null)
        {
            visitor.Visit(Modifier);
        }
        if (FromItems != null)
        {
            foreach (FromItem item in FromItems)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Holds only a list of BackupDeviceNode entries, visited in list order.
/// </summary>
internal sealed class EntriesNode : Parser.Base.AstNode
{
    private Parser.Base.OwnedList<BackupDeviceNode> entries;

    public EntriesNode(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<BackupDeviceNode> Entries
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return entries ?? (entries = new Parser.Base.OwnedList<BackupDeviceNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322563794);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Entries != null)
        {
            foreach (BackupDeviceNode entry in Entries)
            {
                if (entry != null)
                {
                    visitor.Visit(entry);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Db2 SET statement with a set type, a target, a list of PathItem options and a list of
/// assignments. ToOmniAssignment reduces it to a single Omni assignment.
/// </summary>
internal sealed class SetStatement2 : Parser.Db2.Ast.Statement
{
    private Parser.Db2.SetType setType;
    private Parser.Base.OwnedList<Parser.Db2.Ast.PathItem> options;
    private Parser.Base.OwnedList<SetAssignmentNode> assignments;
    private IdentifierExpression target;

    public SetStatement2(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    /// <summary>
    /// Converts only the first assignment into one AssignmentStatement that spans the whole
    /// statement's range. Example: with two assignments, only the first one's target and value
    /// appear. With none, FirstOrDefault gives null, and both Target and Expression end up null.
    /// </summary>
    internal Parser.Omni.Ast.Statement ToOmniAssignment()
    {
        // Assignments is created on demand, so FirstOrDefault never sees a null list. Each ?. step
        // in the initializer turns a missing link into a null field instead of an exception.
        var first = Assignments.FirstOrDefault();
        return new Parser.Omni.Ast.AssignmentStatement(TextRange)
        {
            Target = first?.Target?.Name?.ToOmniFullName(),
            Expression = first?.Value?.AsOmniExpression(),
        };
    }
    internal Parser.Db2.SetType GetSetType()
    {
        return setType;
    }
    /// <summary>
    /// Stored as given; ToOmniAssignment does not read it.
    /// </summary>
    internal void SetSetType(Parser.Db2.SetType value)
    {
        setType = value;
    }
    [Parser.Base.Child]
    internal IdentifierExpression Target
    {
        get
        {
            return target;
        }
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<Parser.Db2.Ast.PathItem> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return options ?? (options = new Parser.Base.OwnedList<Parser.Db2.Ast.PathItem>(this));
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<SetAssignmentNode> Assignments
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return assignments ?? (assignments = new Parser.Base.OwnedList<SetAssignmentNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322515282);
        }
    }
    /// <summary>
    /// Visit order is Target, then each option, then each assignment, then the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (Options != null)
        {
            foreach (Parser.Db2.Ast.PathItem option in Options)
            {
                if (option != null)
                {
                    visitor.Visit(option);
                }
            }
        }
        if (Assignments != null)
        {
            foreach (SetAssignmentNode assignment in Assignments)
            {
                if (assignment != null)
                {
                    visitor.Visit(assignment);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// An expression with no data of its own; conversion in either direction carries only the text
/// range.
/// </summary>
internal sealed class DefaultExpr : Parser.Db2.Ast.Expression
{
    /// <summary>
    /// Only omni.TextRange is read; nothing else is taken from the Omni node.
    /// </summary>
    internal DefaultExpr(Parser.Omni.Ast.DefaultExpression omni) : this(omni.TextRange)
    {
    }
    public DefaultExpr(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    /// <summary>
    /// Returns a fresh Omni node on every call, so two calls never share an instance.
    /// </summary>
    internal Parser.Omni.Ast.DefaultExpression ToOmni()
    {
        return new Parser.Omni.Ast.DefaultExpression(TextRange);
    }
    /// <summary>
    /// Defers to ToOmni, so code holding a general Db2 expression gets the same result as a direct
    /// ToOmni call.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression()
    {
        return ToOmni();
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322513948);
        }
    }
}
/// <summary>
/// Loop or range bounds: real-literal start and end, an expression step and an on/off limit option.
/// All four are optional and are visited in that order.
/// </summary>
internal sealed class BoundsNode : Parser.Base.AstNode
{
    private RealLiteral2 start;
    private RealLiteral2 end;
    private SqlExpression step;
    private OnOffOptionNode limit;

    public BoundsNode(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    [Parser.Base.Child]
    internal RealLiteral2 Start
    {
        get
        {
            return start;
        }
        set
        {
            start = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal RealLiteral2 End
    {
        get
        {
            return end;
        }
        set
        {
            end = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SqlExpression Step
    {
        get
        {
            return step;
        }
        set
        {
            step = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal OnOffOptionNode Limit
    {
        get
        {
            return limit;
        }
        set
        {
            limit = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322559316);
        }
    }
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
        if (Step != null)
        {
            visitor.Visit(Step);
        }
        if (Limit != null)
        {
            visitor.Visit(Limit);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// One Teradata user or database option. OptionKind says which option it is; the remaining flags,
/// enum values, single children and lists hold its parts. There is no conversion method, so all
/// state comes from the setters and list adds.
/// </summary>
internal sealed class DatabaseOptions : Parser.Base.AstNode
{
    /// <summary>
    /// Until SetOptionKind runs this holds the enum's default value, like the other enum fields
    /// here.
    /// </summary>
    private Parser.Teradata.UserDatabaseOptionKind optionKind;
    /// <summary>
    /// Every bool below starts false, so an option that never sets a flag reads as all flags off.
    /// </summary>
    private bool hasBefore;
    private bool hasAfter;
    private Parser.Teradata.JournalLead journalLead;
    private Parser.Teradata.JournalBeforeAfter journalBeforeAfter;
    private bool isDual;
    private bool isLocal;
    private Parser.Teradata.InvalidForm invalidForm;
    private bool isNoJournal;
    private bool isDefault;
    private bool isAtomic;
    private bool isChecksum;
    private bool isFallback;
    private bool isBlock;
    /// <summary>
    /// Four repeated-child lists, each created on first read with this node as owner.
    /// </summary>
    private Parser.Base.OwnedList<Parser.Teradata.Ast.Expression> expressions;
    private Parser.Base.OwnedList<TableReferenceExpressionNode> columns;
    private Parser.Base.OwnedList<StorageFormatClause> clauses;
    private Parser.Base.OwnedList<ExpressionWithFlags> constraints;
    private Parser.Teradata.Ast.Expression firstExpression;
    private Parser.Teradata.Ast.Expression secondExpression;
    private QualifiedNameExpression modifier;

    public DatabaseOptions(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    internal Parser.Teradata.UserDatabaseOptionKind GetOptionKind()
    {
        return optionKind;
    }
    internal void SetOptionKind(Parser.Teradata.UserDatabaseOptionKind value)
    {
        optionKind = value;
    }
    /// <summary>
    /// These Get/Set pairs do no checks, so combinations such as HasBefore and HasAfter both true,
    /// or IsNoJournal with a JournalLead set, are stored as given.
    /// </summary>
    internal bool GetHasBefore()
    {
        return hasBefore;
    }
    internal void SetHasBefore(bool value)
    {
        hasBefore = value;
    }
    internal bool GetHasAfter()
    {
        return hasAfter;
    }
    internal void SetHasAfter(bool value)
    {
        hasAfter = value;
    }
    internal Parser.Teradata.JournalLead GetJournalLead()
    {
        return journalLead;
    }
    internal void SetJournalLead(Parser.Teradata.JournalLead value)
    {
        journalLead = value;
    }
    internal Parser.Teradata.JournalBeforeAfter GetJournalBeforeAfter()
    {
        return journalBeforeAfter;
    }
    internal void SetJournalBeforeAfter(Parser.Teradata.JournalBeforeAfter value)
    {
        journalBeforeAfter = value;
    }
    internal bool GetIsDual()
    {
        return isDual;
    }
    internal void SetIsDual(bool value)
    {
        isDual = value;
    }
    internal bool GetIsLocal()
    {
        return isLocal;
    }
    internal void SetIsLocal(bool value)
    {
        isLocal = value;
    }
    internal Parser.Teradata.InvalidForm GetInvalidForm()
    {
        return invalidForm;
    }
    internal void SetInvalidForm(Parser.Teradata.InvalidForm value)
    {
        invalidForm = value;
    }
    internal bool GetIsNoJournal()
    {
        return isNoJournal;
    }
    internal void SetIsNoJournal(bool value)
    {
        isNoJournal = value;
    }
    internal bool GetIsDefault()
    {
        return isDefault;
    }
    internal void SetIsDefault(bool value)
    {
        isDefault = value;
    }
    internal bool GetIsAtomic()
    {
        return isAtomic;
    }
    internal void SetIsAtomic(bool value)
    {
        isAtomic = value;
    }
    internal bool GetIsChecksum()
    {
        return isChecksum;
    }
    internal void SetIsChecksum(bool value)
    {
        isChecksum = value;
    }
    internal bool GetIsFallback()
    {
        return isFallback;
    }
    internal void SetIsFallback(bool value)
    {
        isFallback = value;
    }
    internal bool GetIsBlock()
    {
        return isBlock;
    }
    internal void SetIsBlock(bool value)
    {
        isBlock = value;
    }
    /// <summary>
    /// First and second expressions are separate child slots, distinct from the Expressions list
    /// below.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression FirstExpression
    {
        get
        {
            return firstExpression;
        }
        set
        {
            firstExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression SecondExpression
    {
        get
        {
            return secondExpression;
        }
        set
        {
            secondExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal QualifiedNameExpression Modifier
    {
        get
        {
            return modifier;
        }
        set
        {
            modifier = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<Parser.Teradata.Ast.Expression> Expressions
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return expressions ?? (expressions = new Parser.Base.OwnedList<Parser.Teradata.Ast.Expression>(this));
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<TableReferenceExpressionNode> Columns
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return columns ?? (columns = new Parser.Base.OwnedList<TableReferenceExpressionNode>(this));
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<StorageFormatClause> Clauses
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return clauses ?? (clauses = new Parser.Base.OwnedList<StorageFormatClause>(this));
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<ExpressionWithFlags> Constraints
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return constraints ?? (constraints = new Parser.Base.OwnedList<ExpressionWithFlags>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322623375);
        }
    }
    /// <summary>
    /// Visit order is FirstExpression, SecondExpression, Modifier, then the Expressions, Columns,
    /// Clauses and Constraints lists in that order, then the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstExpression != null)
        {
            visitor.Visit(FirstExpression);
        }
        if (SecondExpression != null)
        {
            visitor.Visit(SecondExpression);
        }
        if (Modifier != null)
        {
            visitor.Visit(Modifier);
        }
        // Each list getter allocates when needed, so these four tests always pass.
        if (Expressions != null)
        {
            foreach (Parser.Teradata.Ast.Expression expression in Expressions)
            {
                if (expression != null)
                {
                    visitor.Visit(expression);
                }
            }
        }
        if (Columns != null)
        {
            foreach (TableReferenceExpressionNode column in Columns)
            {
                if (column != null)
                {
                    visitor.Visit(column);
                }
            }
        }
        if (Clauses != null)
        {
            foreach (StorageFormatClause clause in Clauses)
            {
                if (clause != null)
                {
                    visitor.Visit(clause);
                }
            }
        }
        if (Constraints != null)
        {
            foreach (ExpressionWithFlags constraint in Constraints)
            {
                if (constraint != null)
                {
                    visitor.Visit(constraint);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// Db2 FOR loop with an optional start label, an iterator name, a range name, a body statement, an
/// optional end label and a list of inner statements. ToOmniForLoop builds an Omni ForLoopStatement
/// from them.
/// </summary>
internal sealed class ForLoopStatement2 : Parser.Db2.Ast.Statement, ILabelableStatement
{
    void ILabelableStatement.SetLabel(IdentifierExpression label) => Label = label;

    private Parser.Base.OwnedList<Parser.Db2.Ast.Statement> statements;
    private IdentifierExpression label;
    private IdentifierExpression iterator;
    private IdentifierExpression range;
    private Parser.Db2.Ast.Statement body;
    private IdentifierExpression endLabel;

    public ForLoopStatement2(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    /// <summary>
    /// Builds the Omni loop step by step: the iterator and its sequence, then the converted inner
    /// statements, then the labels. The loop, the iterator and the sequence all take this
    /// statement's text range.
    /// </summary>
    internal Parser.Omni.Ast.ForLoopStatement ToOmniForLoop()
    {
        Parser.Omni.Ast.ForLoopStatement loop = new Parser.Omni.Ast.ForLoopStatement(TextRange);
        // No Iterator gives an empty Iterands array rather than null; otherwise there is exactly
        // one iterand. The sequence statement comes from Body only when Body is a
        // SubquerySelectStatement2, through BuildSelect; any other body leaves it null. The cast
        // through object lets the as-test compile whatever the static relation between the two
        // types.
        loop.Iterator = new Parser.Omni.Ast.Iterator(TextRange)
        {
            Iterands = Iterator == null ? System.Array.Empty<Parser.Omni.Ast.Identifier>() : new Parser.Omni.Ast.Identifier[] { Iterator.ToOmniIdentifier() },
            Sequence = new Parser.Omni.Ast.IterationSequence(TextRange)
            {
                Type = Parser.Omni.IterationSequenceType.Statement,
                Statement = ((object)Body as SubquerySelectStatement2)?.BuildSelect()
            },
        };
        // Each inner statement is converted with AsOmniStatement and null results are dropped.
        // Example: three statements where one converts to null give an array of two, in the same
        // order. The lambdas are static, so they capture nothing.
        loop.Statements = Statements.Select(static (Parser.Db2.Ast.Statement a) => a.AsOmniStatement()).Where(static a => a is not null).ToArray();
        // Without a Label, loop.Label is left as the Omni node set it; with one, it is wrapped in
        // a Label node that carries the label's own range.
        if (Label != null)
        {
            loop.Label = new Parser.Omni.Ast.Label(Label.TextRange)
            {
                Name = Label.ToOmniIdentifier()
            };
        }
        // The end label is converted directly with no Label wrapper, and it is null when there is
        // none.
        loop.EndLabel = EndLabel?.ToOmniIdentifier();
        return loop;
    }
    /// <summary>
    /// Public, unlike the other children, and parented like them.
    /// </summary>
    [Parser.Base.Child]
    public IdentifierExpression Label
    {
        get
        {
            return label;
        }
        set
        {
            label = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal IdentifierExpression Iterator
    {
        get
        {
            return iterator;
        }
        set
        {
            iterator = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal IdentifierExpression Range
    {
        get
        {
            return range;
        }
        set
        {
            range = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Db2.Ast.Statement Body
    {
        get
        {
            return body;
        }
        set
        {
            body = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal IdentifierExpression EndLabel
    {
        get
        {
            return endLabel;
        }
        set
        {
            endLabel = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<Parser.Db2.Ast.Statement> Statements
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return statements ?? (statements = new Parser.Base.OwnedList<Parser.Db2.Ast.Statement>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322513699);
        }
    }
    /// <summary>
    /// Visit order is Label, Iterator, Range, Body, EndLabel, then each inner statement, then the
    /// base class; the Body is visited before the Statements list.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Label != null)
        {
            visitor.Visit(Label);
        }
        if (Iterator != null)
        {
            visitor.Visit(Iterator);
        }
        if (Range != null)
        {
            visitor.Visit(Range);
        }
        if (Body != null)
        {
            visitor.Visit(Body);
        }
        if (EndLabel != null)
        {
            visitor.Visit(EndLabel);
        }
        if (Statements != null)
        {
            foreach (Parser.Db2.Ast.Statement statement in Statements)
            {
                if (statement != null)
                {
                    visitor.Visit(statement);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// An identifier list split into a Head and a Rest list; Head is visited first, then Rest in list
/// order.
/// </summary>
internal sealed class ArgumentListNode2 : Parser.Base.AstNode
{
    private Parser.Base.OwnedList<IdentifierExpression> rest;
    private IdentifierExpression head;

    public ArgumentListNode2(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    [Parser.Base.Child]
    internal IdentifierExpression Head
    {
        get
        {
            return head;
        }
        set
        {
            head = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<IdentifierExpression> Rest
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            // Created on first read, so a list with only a head still gets an empty Rest once it
            // is traversed.
            return rest ?? (rest = new Parser.Base.OwnedList<IdentifierExpression>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322514558);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
        {
            visitor.Visit(Head);
        }
        if (Rest != null)
        {
            foreach (IdentifierExpression item in Rest)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
/// <summary>
/// A two-sided node built on TypedNodeBase, with a FourPartNode on the left and an SqlExpression on
/// the right. Each side is optional, and the left side is visited first.
/// </summary>
internal sealed class ComparisonNode2 : TypedNodeBase
{
    private FourPartNode left;
    private SqlExpression right;

    public ComparisonNode2(Parser.Base.TextRange textRange) : base(textRange)
    {
    }
    [Parser.Base.Child]
    internal FourPartNode Left
    {
        get
        {
            return left;
        }
        set
        {
            left = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SqlExpression Right
    {
        get
        {
            return right;
        }
        set
        {
            right = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322536138);
        }
    }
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
