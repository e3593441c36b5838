/*
 * Defines syntax tree node classes that store parsed pieces of database scripts as flag fields and
 * child nodes. Each child property's setter stores the node and, when it is not null, makes this
 * node its parent. List children live in an OwnedList that is created on first read with this node
 * passed to it. AcceptChildren hands each non-null child to the visitor in a fixed order and then
 * lets the base class continue the walk. FromItem and BetweenExpression2 also convert their
 * content to the common Omni tree: FromItem folds its joins left to right into nested joined
 * tables, and BetweenExpression2 converts its three operands in both directions.
 */
using System;
using System.Collections.Immutable;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Teradata;
using Parser.Teradata.Ast;

#nullable enable

/// <summary>
/// Holds up to three identifier children in fixed slots. Any slot may stay null, and a null slot is
/// then skipped during visiting.
/// </summary>
internal sealed class AstFallbackNode : Parser.Base.AstNode
{
    private IdentifierExpression _first;
    private IdentifierExpression _second;
    private IdentifierExpression _third;

    public AstFallbackNode(Parser.Base.TextRange tr) : base(tr) { }

    [Parser.Base.Child]
    internal IdentifierExpression First
    {
        get => this._first;
        // The value is stored before it is linked. Assigning null only empties the slot, while a
        // non-null node gets this node as its parent, so an upward walk from that child reaches
        // here.
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierExpression Second
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierExpression Third
    {
        get => this._third;
        set
        {
            this._third = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The display name is fetched from StringResolver with a fixed key on every read, because an
    /// expression-bodied property does not cache it.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322515557);

    /// <summary>
    /// Visits First, Second and Third in that order and skips null slots. Only then does it call
    /// the base walk, so the visitor sees this node's own children before anything the base class
    /// adds. The visitor is passed by ref so that a struct visitor keeps the state it changes.
    /// </summary>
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

        if (Third != null)
        {
            visitor.Visit(Third);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Same three-slot shape and linking rules as AstFallbackNode, but the slots hold Teradata
/// expressions instead of identifiers.
/// </summary>
internal sealed class PartitionSpec : Parser.Base.AstNode
{
    private Parser.Teradata.Ast.Expression _first;
    private Parser.Teradata.Ast.Expression _second;
    private Parser.Teradata.Ast.Expression _third;

    public PartitionSpec(Parser.Base.TextRange tr) : base(tr) { }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression First
    {
        get => this._first;
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression Second
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression Third
    {
        get => this._third;
        set
        {
            this._third = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322619549);

    /// <summary>
    /// Expressions are visited First, Second, Third; an absent one is skipped silently rather than
    /// reported.
    /// </summary>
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

        if (Third != null)
        {
            visitor.Visit(Third);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Records cursor options as independent flags and enums, plus a SelectStatement child and a list
/// of SimpleName items. Setting one flag never clears another, so for example both Local and Global
/// read true if a caller sets both. An unset flag reads false and an unset enum reads its default
/// value.
/// </summary>
internal sealed class StatementBlock6 : Parser.Base.AstNode
{
    private bool _local;
    private bool _global;
    private bool _insensitive;
    private Parser.TSQL.Base.CursorType _cursorType;
    private Parser.TSQL.Base.CursorUpdateMode _updateMode;
    private bool _forwardOnly;
    private bool _readOnly;
    private bool _scrollable;
    private bool _holdable;
    /// <summary>
    /// Stays null until Items is first read, which creates it.
    /// </summary>
    private Parser.Base.OwnedList<SimpleName> _items;
    private SelectStatement _name;

    public StatementBlock6(Parser.Base.TextRange tr) : base(tr) { }

    internal bool GetLocal()
    {
        return this._local;
    }

    internal void SetLocal(bool value)
    {
        this._local = value;
    }

    internal bool GetGlobal()
    {
        return this._global;
    }

    internal void SetGlobal(bool value)
    {
        this._global = value;
    }

    internal bool GetInsensitive()
    {
        return this._insensitive;
    }

    internal void SetInsensitive(bool value)
    {
        this._insensitive = value;
    }

    internal Parser.TSQL.Base.CursorType GetCursorType()
    {
        return this._cursorType;
    }

    internal void SetCursorType(Parser.TSQL.Base.CursorType value)
    {
        this._cursorType = value;
    }

    internal Parser.TSQL.Base.CursorUpdateMode GetUpdateMode()
    {
        return this._updateMode;
    }

    internal void SetUpdateMode(Parser.TSQL.Base.CursorUpdateMode value)
    {
        this._updateMode = value;
    }

    internal bool GetForwardOnly()
    {
        return this._forwardOnly;
    }

    internal void SetForwardOnly(bool value)
    {
        this._forwardOnly = value;
    }

    internal bool GetReadOnly()
    {
        return this._readOnly;
    }

    internal void SetReadOnly(bool value)
    {
        this._readOnly = value;
    }

    internal bool GetScrollable()
    {
        return this._scrollable;
    }

    internal void SetScrollable(bool value)
    {
        this._scrollable = value;
    }

    internal bool GetHoldable()
    {
        return this._holdable;
    }

    internal void SetHoldable(bool value)
    {
        this._holdable = value;
    }

    /// <summary>
    /// Holds the SelectStatement child, which is visited before the items.
    /// </summary>
    [Parser.Base.Child]
    internal SelectStatement Name
    {
        get => this._name;
        set
        {
            this._name = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Never returns null: the first read creates an empty OwnedList with this node passed as its
    /// owner, and later reads return that same list. The AggressiveInlining hint asks the JIT to
    /// inline this accessor.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<SimpleName> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._items ??= new Parser.Base.OwnedList<SimpleName>(this);
    }

    public override string NodeName => StringResolver.GetString(-322554172);

    /// <summary>
    /// Because Items never returns null, the null test always passes, and the first walk creates
    /// the empty list as a side effect. Null entries inside the list are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Items != null)
        {
            foreach (SimpleName n in Items)
            {
                if (n != null)
                {
                    visitor.Visit(n);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Stores the parsed options and parts of a definition: determinism and null-input flags, a method
/// kind, security and SQL data access settings, a parameter list, and several name, type and option
/// children. IsDeterministic and Determinism are separate fields, and nothing here keeps them in
/// step.
/// </summary>
internal sealed class ConstraintDefinition : Parser.Base.AstNode
{
    private bool _isDeterministic;
    private Parser.Teradata.MethodKind _methodKind;
    private bool _isNullOnNullInput;
    private bool _isSecurityDefiner;
    private Parser.Teradata.Determinism _determinism;
    private Parser.Teradata.SqlDataAccess _sqlDataAccess;
    /// <summary>
    /// Created lazily by Parameters; the walk reads it last.
    /// </summary>
    private Parser.Base.OwnedList<FlaggedTriple> _parameters;
    private QualifiedNameExpression _returnType;
    private DataTypeNode2 _bodyName;
    private DataTypeNode2 _externalName;
    private QualifiedNameExpression _declaredType;
    private IdentifierNode _firstOption;
    private IdentifierNode _secondOption;

    public ConstraintDefinition(Parser.Base.TextRange tr) : base(tr) { }

    internal bool GetIsDeterministic()
    {
        return this._isDeterministic;
    }

    internal void SetIsDeterministic(bool value)
    {
        this._isDeterministic = value;
    }

    internal Parser.Teradata.MethodKind GetMethodKind()
    {
        return this._methodKind;
    }

    internal void SetMethodKind(Parser.Teradata.MethodKind value)
    {
        this._methodKind = value;
    }

    internal bool GetIsNullOnNullInput()
    {
        return this._isNullOnNullInput;
    }

    internal void SetIsNullOnNullInput(bool value)
    {
        this._isNullOnNullInput = value;
    }

    internal bool GetIsSecurityDefiner()
    {
        return this._isSecurityDefiner;
    }

    internal void SetIsSecurityDefiner(bool value)
    {
        this._isSecurityDefiner = value;
    }

    internal Parser.Teradata.Determinism GetDeterminism()
    {
        return this._determinism;
    }

    internal void SetDeterminism(Parser.Teradata.Determinism value)
    {
        this._determinism = value;
    }

    internal Parser.Teradata.SqlDataAccess GetSqlDataAccess()
    {
        return this._sqlDataAccess;
    }

    internal void SetSqlDataAccess(Parser.Teradata.SqlDataAccess value)
    {
        this._sqlDataAccess = value;
    }

    [Parser.Base.Child]
    internal QualifiedNameExpression ReturnType
    {
        get => this._returnType;
        set
        {
            this._returnType = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal DataTypeNode2 BodyName
    {
        get => this._bodyName;
        set
        {
            this._bodyName = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal DataTypeNode2 ExternalName
    {
        get => this._externalName;
        set
        {
            this._externalName = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QualifiedNameExpression DeclaredType
    {
        get => this._declaredType;
        set
        {
            this._declaredType = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode FirstOption
    {
        get => this._firstOption;
        set
        {
            this._firstOption = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode SecondOption
    {
        get => this._secondOption;
        set
        {
            this._secondOption = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The first read creates an empty list, so callers can add parameters without checking for
    /// null.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<FlaggedTriple> Parameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._parameters ??= new Parser.Base.OwnedList<FlaggedTriple>(this);
    }

    public override string NodeName => StringResolver.GetString(-322623448);

    /// <summary>
    /// Visits the single children in declaration order, from ReturnType through SecondOption, and
    /// then each non-null parameter. The scalar flags and enums are never visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ReturnType != null)
        {
            visitor.Visit(ReturnType);
        }

        if (BodyName != null)
        {
            visitor.Visit(BodyName);
        }

        if (ExternalName != null)
        {
            visitor.Visit(ExternalName);
        }

        if (DeclaredType != null)
        {
            visitor.Visit(DeclaredType);
        }

        if (FirstOption != null)
        {
            visitor.Visit(FirstOption);
        }

        if (SecondOption != null)
        {
            visitor.Visit(SecondOption);
        }

        if (Parameters != null)
        {
            foreach (FlaggedTriple n in Parameters)
            {
                if (n != null)
                {
                    visitor.Visit(n);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Leaf node holding only a trigger event type. It has no children, so the inherited AcceptChildren
/// is used as it stands.
/// </summary>
internal sealed class TriggerEvent2 : Parser.Base.AstNode
{
    private Parser.TSQL.Base.TriggerEventType _eventType;

    public TriggerEvent2(Parser.Base.TextRange tr) : base(tr) { }

    internal Parser.TSQL.Base.TriggerEventType GetEventType()
    {
        return this._eventType;
    }

    internal void SetEventType(Parser.TSQL.Base.TriggerEventType value)
    {
        this._eventType = value;
    }

    public override string NodeName => StringResolver.GetString(-322441456);
}

/// <summary>
/// Statement node with a notification type, one name and a list of event names. Name is visited
/// before the events, and the type enum is never visited.
/// </summary>
internal sealed class DropEventNotificationStatement : Parser.TSQL.Base.Ast.Statement
{
    private Parser.TSQL.Base.DropEventNotificationType _notificationType;
    private Parser.Base.OwnedList<FullyQualifiedNameNode> _events;
    private SimpleName _name;

    public DropEventNotificationStatement(Parser.Base.TextRange tr) : base(tr) { }

    internal Parser.TSQL.Base.DropEventNotificationType GetNotificationType()
    {
        return this._notificationType;
    }

    internal void SetNotificationType(Parser.TSQL.Base.DropEventNotificationType value)
    {
        this._notificationType = value;
    }

    [Parser.Base.Child]
    internal SimpleName Name
    {
        get => this._name;
        set
        {
            this._name = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The first read creates an empty list, so a statement with no events still yields an empty
    /// sequence.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<FullyQualifiedNameNode> Events
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._events ??= new Parser.Base.OwnedList<FullyQualifiedNameNode>(this);
    }

    public override string NodeName => StringResolver.GetString(-322556125);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Events != null)
        {
            foreach (FullyQualifiedNameNode n in Events)
            {
                if (n != null)
                {
                    visitor.Visit(n);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds three children of different kinds: a table source, a block and a simple name, visited in
/// that order.
/// </summary>
internal sealed class UnpivotClause2 : Parser.Base.AstNode
{
    private TableSourceNode _first;
    private BlockNode _second;
    private SimpleName _third;

    public UnpivotClause2(Parser.Base.TextRange tr) : base(tr) { }

    [Parser.Base.Child]
    internal TableSourceNode First
    {
        get => this._first;
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal BlockNode Second
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName Third
    {
        get => this._third;
        set
        {
            this._third = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322547261);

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

        if (Third != null)
        {
            visitor.Visit(Third);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds two SimpleName children with a QuotedStringLiteral in the Second slot. The walk visits the
/// string between the two names.
/// </summary>
internal sealed class CreateApplicationRoleStatement : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _first;
    private QuotedStringLiteral _second;
    private SimpleName _third;

    public CreateApplicationRoleStatement(Parser.Base.TextRange tr) : base(tr) { }

    [Parser.Base.Child]
    internal SimpleName First
    {
        get => this._first;
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral Second
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName Third
    {
        get => this._third;
        set
        {
            this._third = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322555589);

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

        if (Third != null)
        {
            visitor.Visit(Third);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Stores a permission set type next to three children. The middle child is typed as a general
/// SqlExpression rather than a literal, so any expression node fits there, and the enum is not
/// visited.
/// </summary>
internal sealed class CreateAssemblyStatement : Parser.TSQL.Base.Ast.Statement
{
    private Parser.TSQL.Base.WithPermissionSetType _permissionSetType;
    private SimpleName _first;
    private SqlExpression _second;
    private SimpleName _third;

    public CreateAssemblyStatement(Parser.Base.TextRange tr) : base(tr) { }

    internal Parser.TSQL.Base.WithPermissionSetType GetPermissionSetType()
    {
        return this._permissionSetType;
    }

    internal void SetPermissionSetType(Parser.TSQL.Base.WithPermissionSetType value)
    {
        this._permissionSetType = value;
    }

    [Parser.Base.Child]
    internal SimpleName First
    {
        get => this._first;
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SqlExpression Second
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName Third
    {
        get => this._third;
        set
        {
            this._third = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322555553);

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

        if (Third != null)
        {
            visitor.Visit(Third);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Leaf node with no fields of its own, so it records only its kind and text range.
/// </summary>
internal sealed class ConstraintNode3 : Parser.Base.AstNode
{
    public ConstraintNode3(Parser.Base.TextRange tr) : base(tr) { }

    public override string NodeName => StringResolver.GetString(-322557439);
}

/// <summary>
/// SimpleName subtype with two constructors; the second runs the range-only constructor first and
/// then stores the contents through SetName.
/// </summary>
internal sealed class BracketedIdentifier2 : SimpleName
{
    public BracketedIdentifier2(Parser.Base.TextRange localtr) : base(localtr) { }

    public BracketedIdentifier2(string contents, Parser.Base.TextRange lcoaltr) : this(lcoaltr)
    {
        this.Name = contents;
    }

    public override string NodeName => StringResolver.GetString(-322552292);
}

/// <summary>
/// Three IdentifierNode slots that follow the same linking and visiting rules as AstFallbackNode.
/// </summary>
internal sealed class IdentifierTripleNode : Parser.Base.AstNode
{
    private IdentifierNode _first;
    private IdentifierNode _second;
    private IdentifierNode _third;

    internal IdentifierTripleNode(Parser.Base.TextRange tr) : base(tr) { }

    [Parser.Base.Child]
    internal IdentifierNode First
    {
        get => this._first;
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode Second
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode Third
    {
        get => this._third;
        set
        {
            this._third = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322619630);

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

        if (Third != null)
        {
            visitor.Visit(Third);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds two name children followed by a lazily created list of ItemListNode8 entries. The walk
/// visits First, Second, and then the list.
/// </summary>
internal sealed class CreateExternalLanguageStatement : Parser.TSQL.Base.Ast.Statement
{
    private Parser.Base.OwnedList<ItemListNode8> _items;
    private SimpleName _first;
    private SimpleName _second;

    public CreateExternalLanguageStatement(Parser.Base.TextRange tr) : base(tr) { }

    [Parser.Base.Child]
    internal SimpleName First
    {
        get => this._first;
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName Second
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<ItemListNode8> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._items ??= new Parser.Base.OwnedList<ItemListNode8>(this);
    }

    public override string NodeName => StringResolver.GetString(-322555194);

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

        if (Items != null)
        {
            foreach (ItemListNode8 n in Items)
            {
                if (n != null)
                {
                    visitor.Visit(n);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds a source table reference and an ordered list of joins. BuildTableReference turns these
/// into one Omni table reference.
/// </summary>
internal sealed class FromItem : Parser.Base.AstNode
{
    private Parser.Base.OwnedList<TableJoin> _joins;
    private TableReferenceNode2 _source;

    public FromItem(Parser.Base.TextRange tr) : base(tr) { }

    /// <summary>
    /// Folds the joins left to right, so the result built so far becomes the left side of the next
    /// join, which gives a left-deep tree. For example, source A with joins LeftOuter B ON c and
    /// then Comma C yields a cross join whose left side is (A left outer join B on c) and whose
    /// right side is C. With no joins, the source's own reference is returned unchanged. Source
    /// must be set, and each join needs a Table.
    /// </summary>
    internal Parser.Omni.Ast.TableReference BuildTableReference()
    {
        // Starts the fold with the source; each pass of the loop wraps current in one more level.
        Parser.Omni.Ast.TableReference current = this.Source.BuildTableReference();
        foreach (TableJoin clause in this.Joins)
        {
            Parser.Omni.Ast.TableReference right = clause.Table.BuildTableReference();
            // The condition may be null, in which case no specification is built.
            Parser.Teradata.Ast.Expression onExpression = clause.Condition;
            // The specification is built for every join, but only the qualified-join branch
            // attaches it, so a condition on a cross or comma join does not appear in the result.
            Parser.Omni.Ast.JoinSpecification specification =
                onExpression == null
                    ? null
                    : new Parser.Omni.Ast.JoinSpecification(onExpression.TextRange)
                    {
                        Type = Parser.Omni.JoinSpecificationType.Condition,
                        Condition = onExpression.AsOmniExpression(),
                    };

            Parser.Omni.Ast.JoinedTable joinedTable;
            switch (clause.GetJoinType())
            {
                // Cross and comma joins both become an Omni CrossJoin, which has no specification
                // slot.
                case Parser.Teradata.TableJoinType.Cross:
                case Parser.Teradata.TableJoinType.Comma:
                    joinedTable = new Parser.Omni.Ast.JoinedTable(clause.TextRange)
                    {
                        Type = Parser.Omni.JoinedTableType.CrossJoin,
                        Cross = new Parser.Omni.Ast.CrossJoin(clause.TextRange)
                        {
                            Left = current,
                            Right = right,
                        },
                    };
                    break;
                // Every other kind becomes a qualified join. The inner switch maps the three outer
                // kinds one to one and turns any remaining kind into Inner.
                default:
                    joinedTable = new Parser.Omni.Ast.JoinedTable(clause.TextRange)
                    {
                        Type = Parser.Omni.JoinedTableType.QualifiedJoin,
                        Qualified = new Parser.Omni.Ast.QualifiedJoin(clause.TextRange)
                        {
                            JoinType = clause.GetJoinType() switch
                            {
                                Parser.Teradata.TableJoinType.LeftOuter => Parser.Omni.TableJoinType.LeftOuter,
                                Parser.Teradata.TableJoinType.RightOuter => Parser.Omni.TableJoinType.RightOuter,
                                Parser.Teradata.TableJoinType.FullOuter => Parser.Omni.TableJoinType.FullOuter,
                                _ => Parser.Omni.TableJoinType.Inner,
                            },
                            Left = current,
                            Right = right,
                            Specification = specification,
                        },
                    };
                    break;
            }

            // Wraps the joined table so it can be the left operand of the next pass. Its range
            // equals the join clause's range, because joinedTable was built from that range.
            current = new Parser.Omni.Ast.TableReference(joinedTable.TextRange)
            {
                Type = Parser.Omni.TableReferenceType.JoinedTable,
                JoinedTable = joinedTable,
            };
        }

        return current;
    }

    [Parser.Base.Child]
    internal TableReferenceNode2 Source
    {
        get => this._source;
        set
        {
            this._source = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Never null, because the first read creates an empty list; BuildTableReference loops over it
    /// without a check.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<TableJoin> Joins
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._joins ??= new Parser.Base.OwnedList<TableJoin>(this);
    }

    public override string NodeName => StringResolver.GetString(-322508161);

    /// <summary>
    /// Visits Source before the joins, which matches the order the fold consumes them in.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null)
        {
            visitor.Visit(Source);
        }

        if (Joins != null)
        {
            foreach (TableJoin n in Joins)
            {
                if (n != null)
                {
                    visitor.Visit(n);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds a qualified name, a string literal, and a list whose elements are BulkInsertStatement
/// nodes. The walk visits Head, then Tail, then the list in order.
/// </summary>
internal sealed class BulkInsertStatement2 : Parser.TSQL.Base.Ast.Statement
{
    private Parser.Base.OwnedList<BulkInsertStatement> _items;
    private FullyQualifiedNameNode _head;
    private QuotedStringLiteral _tail;

    public BulkInsertStatement2(Parser.Base.TextRange tr) : base(tr) { }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode Head
    {
        get => this._head;
        set
        {
            this._head = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral Tail
    {
        get => this._tail;
        set
        {
            this._tail = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<BulkInsertStatement> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._items ??= new Parser.Base.OwnedList<BulkInsertStatement>(this);
    }

    public override string NodeName => StringResolver.GetString(-322532740);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null)
        {
            visitor.Visit(Head);
        }

        if (Tail != null)
        {
            visitor.Visit(Tail);
        }

        if (Items != null)
        {
            foreach (BulkInsertStatement n in Items)
            {
                if (n != null)
                {
                    visitor.Visit(n);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds a single string literal child, which is visited only when it is set.
/// </summary>
internal sealed class MasterKeyStatement : Parser.TSQL.Base.Ast.Statement
{
    private QuotedStringLiteral _child;

    public MasterKeyStatement(Parser.Base.TextRange tr) : base(tr) { }

    [Parser.Base.Child]
    internal QuotedStringLiteral Child
    {
        get => this._child;
        set
        {
            this._child = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322564092);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
        {
            visitor.Visit(Child);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Stores an extent type with a start bound and an end node. End is typed TwoOperandNode and may be
/// absent, in which case only Start is visited; the extent type is never visited.
/// </summary>
internal sealed class WindowFrameExtent : Parser.Base.AstNode
{
    private Parser.TSQL.Base.WindowFrameExtentType _extentType;
    private WindowFrameBoundNode _start;
    private TwoOperandNode _end;

    public WindowFrameExtent(Parser.Base.TextRange tr) : base(tr) { }

    internal Parser.TSQL.Base.WindowFrameExtentType GetExtentType()
    {
        return this._extentType;
    }

    internal void SetExtentType(Parser.TSQL.Base.WindowFrameExtentType value)
    {
        this._extentType = value;
    }

    [Parser.Base.Child]
    internal WindowFrameBoundNode Start
    {
        get => this._start;
        set
        {
            this._start = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal TwoOperandNode End
    {
        get => this._end;
        set
        {
            this._end = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322441522);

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

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Db2 expression node for a BETWEEN test that converts to and from the Omni BetweenExpression.
/// </summary>
internal sealed class BetweenExpression2 : Parser.Db2.Ast.Expression
{
    private bool _isNegated;
    private Parser.Db2.Ast.Expression _expression;
    private Parser.Db2.Ast.Expression _leftExpression;
    private Parser.Db2.Ast.Expression _rightExpression;

    /// <summary>
    /// Takes the Omni node's text range through the range constructor, then converts each operand
    /// with FromOmniExpression. Assigning through the properties makes each converted operand a
    /// child of this node.
    /// </summary>
    internal BetweenExpression2(Parser.Omni.Ast.BetweenExpression expression) : this(expression.TextRange)
    {
        SetIsNegated(expression.Negated);
        this.Expression4 = Parser.Db2.Ast.Expression.FromOmniExpression(expression.Expression);
        this.LeftExpression = Parser.Db2.Ast.Expression.FromOmniExpression(expression.LeftExpression);
        this.RightExpression = Parser.Db2.Ast.Expression.FromOmniExpression(expression.RightExpression);
    }

    public BetweenExpression2(Parser.Base.TextRange tr) : base(tr) { }

    /// <summary>
    /// Builds a new Omni node with this range and negation flag and converts each operand back. All
    /// three operands must be set, because AsOmniExpression is called on each one. For example, an
    /// Omni x NOT BETWEEN 1 AND 5 turns into IsNegated true with three Db2 operands, and this
    /// method rebuilds NOT BETWEEN with x, 1 and 5 in the same slots.
    /// </summary>
    internal Parser.Omni.Ast.BetweenExpression ToOmniBetween()
    {
        return new Parser.Omni.Ast.BetweenExpression(this.TextRange)
        {
            Expression = this.Expression4.AsOmniExpression(),
            Negated = this.GetIsNegated(),
            LeftExpression = this.LeftExpression.AsOmniExpression(),
            RightExpression = this.RightExpression.AsOmniExpression(),
        };
    }

    /// <summary>
    /// Overrides the base conversion, so a caller asking any Db2 expression for its Omni form gets
    /// the BETWEEN shape from here.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression()
    {
        return this.ToOmniBetween();
    }

    internal bool GetIsNegated()
    {
        return this._isNegated;
    }

    internal void SetIsNegated(bool value)
    {
        this._isNegated = value;
    }

    /// <summary>
    /// Holds the tested value and is backed by the _expression field.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Db2.Ast.Expression Expression4
    {
        get => this._expression;
        set
        {
            this._expression = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Db2.Ast.Expression LeftExpression
    {
        get => this._leftExpression;
        set
        {
            this._leftExpression = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Db2.Ast.Expression RightExpression
    {
        get => this._rightExpression;
        set
        {
            this._rightExpression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322511677);

    /// <summary>
    /// Visits the tested value first, then the left bound, then the right bound. The negation flag
    /// is not visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression4 != null)
        {
            visitor.Visit(Expression4);
        }

        if (LeftExpression != null)
        {
            visitor.Visit(LeftExpression);
        }

        if (RightExpression != null)
        {
            visitor.Visit(RightExpression);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Stores a handler condition kind with a string-literal condition and an identifier body. The walk
/// visits the condition and then the body, and the kind enum is not visited.
/// </summary>
internal sealed class HandlerClause : Parser.Base.AstNode
{
    private Parser.Teradata.HandlerConditionKind _conditionKind;
    private StringLiteral2 _condition;
    private IdentifierNode _body;

    public HandlerClause(Parser.Base.TextRange tr) : base(tr) { }

    internal Parser.Teradata.HandlerConditionKind GetConditionKind()
    {
        return this._conditionKind;
    }

    internal void SetConditionKind(Parser.Teradata.HandlerConditionKind value)
    {
        this._conditionKind = value;
    }

    [Parser.Base.Child]
    internal StringLiteral2 Condition
    {
        get => this._condition;
        set
        {
            this._condition = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode Body
    {
        get => this._body;
        set
        {
            this._body = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322513253);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }

        if (Body != null)
        {
            visitor.Visit(Body);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Records a matched type and a list of assignment actions. Only the actions are visited, in list
/// order, with null entries skipped.
/// </summary>
internal sealed class MergeAction : Parser.Base.AstNode
{
    private Parser.TSQL.Base.MergeMatchedType _matchedType;
    private Parser.Base.OwnedList<AssignmentNode5> _actions;

    public MergeAction(Parser.Base.TextRange tr) : base(tr) { }

    internal Parser.TSQL.Base.MergeMatchedType GetMatchedType()
    {
        return this._matchedType;
    }

    internal void SetMatchedType(Parser.TSQL.Base.MergeMatchedType value)
    {
        this._matchedType = value;
    }

    /// <summary>
    /// Created empty on first read, so a walk over an action with no assignments still allocates
    /// the list.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<AssignmentNode5> Actions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._actions ??= new Parser.Base.OwnedList<AssignmentNode5>(this);
    }

    public override string NodeName => StringResolver.GetString(-322540511);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Actions != null)
        {
            foreach (AssignmentNode5 n in Actions)
            {
                if (n != null)
                {
                    visitor.Visit(n);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds a provider type enum, a name and a string literal. The walk visits the name first and then
/// the literal, and the enum is not visited.
/// </summary>
internal sealed class AlterCryptographicProviderStatement : Parser.TSQL.Base.Ast.Statement
{
    private Parser.TSQL.Base.AlterCryptographicProviderType _providerType;
    private SimpleName _first;
    private QuotedStringLiteral _second;

    public AlterCryptographicProviderStatement(Parser.Base.TextRange tr) : base(tr) { }

    internal Parser.TSQL.Base.AlterCryptographicProviderType GetProviderType()
    {
        return this._providerType;
    }

    internal void SetProviderType(Parser.TSQL.Base.AlterCryptographicProviderType value)
    {
        this._providerType = value;
    }

    [Parser.Base.Child]
    internal SimpleName First
    {
        get => this._first;
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral Second
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322550011);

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
