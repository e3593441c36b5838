/*
 * Defines statement nodes for block, conditional, loop, CASE, MERGE, GRANT and user-creation
 * syntax drawn from several dialects. Each node keeps its single children in slots whose setters
 * link the child back to the statement, and its repeated parts in lists created on first read with
 * the statement as owner. AcceptChildren visits every non-null single slot in a fixed order first,
 * then each list in turn, then calls the base statement traversal, so visitors see children
 * grouped by slot with single slots ahead of lists. Enum and flag values such as the grant type or
 * the user kind are plain fields reached through get and set methods, and they are never visited.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System;
using System.Runtime.CompilerServices;

internal sealed class CaseStatement : Statement
{
    /// <summary>
    /// Two separate lazily created lists; the whole of WhenClauses is traversed before any entry of
    /// Branches.
    /// </summary>
    private OwnedList<SymmetricKeyStatement>? _whenClauses;
    private OwnedList<Parser.TSQL.Base.EncryptionMechanismNode>? _branches;
    private SimpleName? _subject;
    private SimpleName? _elseResult;
    private SimpleName? _tail;

    public CaseStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? Subject
    {
        get => _subject;
        // Assigning null only empties the slot; the child held before is not touched and keeps its
        // parent link.
        set { _subject = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName? ElseResult
    {
        get => _elseResult;
        set { _elseResult = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName? Tail
    {
        get => _tail;
        set { _tail = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<SymmetricKeyStatement> WhenClauses
    {
        // Reading this property creates the list, so even a traversal leaves an empty list on a
        // CASE that has no when clauses.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _whenClauses ??= new OwnedList<SymmetricKeyStatement>(this);
    }

    [Child]
    internal OwnedList<Parser.TSQL.Base.EncryptionMechanismNode> Branches
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _branches ??= new OwnedList<Parser.TSQL.Base.EncryptionMechanismNode>(this);
    }

    public override String NodeName => StringResolver.GetString(-322554030);

    /// <summary>
    /// ElseResult and Tail are visited before any when clause or branch, so a visitor that needs
    /// the clauses in source order cannot rely on this sequence. Within each list, entries keep
    /// their list order and null entries are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Subject != null)
        {
            visitor.Visit(Subject);
        }
        if (ElseResult != null)
        {
            visitor.Visit(ElseResult);
        }
        if (Tail != null)
        {
            visitor.Visit(Tail);
        }
        if (WhenClauses != null)
        {
            foreach (SymmetricKeyStatement child in WhenClauses)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        if (Branches != null)
        {
            foreach (Parser.TSQL.Base.EncryptionMechanismNode child in Branches)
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

internal sealed class ForStatement : Statement
{
    private OwnedList<AssignmentNode2>? _items;
    private FullyQualifiedNameNode? _target;
    /// <summary>
    /// Source accepts any SqlExpression, unlike the name-typed slots around it, and is visited
    /// second, after Target.
    /// </summary>
    private SqlExpression? _source;
    private SimpleName? _filter;
    private WhereClause2? _alias;

    public ForStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal FullyQualifiedNameNode? Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression? Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName? Filter
    {
        get => _filter;
        set { _filter = value; value?.SetParentNode(this); }
    }

    [Child]
    internal WhereClause2? Alias
    {
        get => _alias;
        set { _alias = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<AssignmentNode2> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<AssignmentNode2>(this);
    }

    public override String NodeName => StringResolver.GetString(-322562568);

    /// <summary>
    /// The order is Target, Source, Filter, Alias, then every non-null Items entry, then the base
    /// children. The single slots are always seen before any item.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (Filter != null)
        {
            visitor.Visit(Filter);
        }
        if (Alias != null)
        {
            visitor.Visit(Alias);
        }
        if (Items != null)
        {
            foreach (AssignmentNode2 child in Items)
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

internal sealed class BlockStatement : Statement
{
    /// <summary>
    /// Both lists hold plain Statement entries, so a visitor gets no marker of which list an entry
    /// came from; only the order separates them, with every Body entry before any Handler entry.
    /// </summary>
    private OwnedList<Statement>? _body;
    private OwnedList<Statement>? _handler;

    public BlockStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal OwnedList<Statement> Body
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _body ??= new OwnedList<Statement>(this);
    }

    [Child]
    internal OwnedList<Statement> Handler
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _handler ??= new OwnedList<Statement>(this);
    }

    public override String NodeName => StringResolver.GetString(-322532583);

    /// <summary>
    /// Walks Body completely, then Handler, skipping null entries in each. Reading either property
    /// creates its list, so both exist after the first traversal.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
        {
            foreach (Statement child in Body)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        if (Handler != null)
        {
            foreach (Statement child in Handler)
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

internal sealed class WhenStatement : Statement
{
    private OwnedList<StatementBlock4>? _conditions;
    private SimpleName? _result;

    public WhenStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? Result
    {
        get => _result;
        set { _result = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<StatementBlock4> Conditions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _conditions ??= new OwnedList<StatementBlock4>(this);
    }

    public override String NodeName => StringResolver.GetString(-322555681);

    /// <summary>
    /// Result is visited before the conditions, even though it is a single slot and the conditions
    /// form a list.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Result != null)
        {
            visitor.Visit(Result);
        }
        if (Conditions != null)
        {
            foreach (StatementBlock4 child in Conditions)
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

internal sealed class MergeStatement2 : Statement
{
    /// <summary>
    /// Match and not-match clauses live in separate lists of different element types and are
    /// traversed one list after the other, not interleaved.
    /// </summary>
    private OwnedList<BetweenPredicate2>? _matchClauses;
    private OwnedList<QuotedStringLiteral>? _notMatchClauses;
    private SimpleName? _target;
    private QuotedStringLiteral? _source;
    private SqlExpression? _condition;
    private AssemblyOptionNode? _output;

    public MergeStatement2(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral? Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression? Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [Child]
    internal AssemblyOptionNode? Output
    {
        get => _output;
        set { _output = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<BetweenPredicate2> MatchClauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _matchClauses ??= new OwnedList<BetweenPredicate2>(this);
    }

    [Child]
    internal OwnedList<QuotedStringLiteral> NotMatchClauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _notMatchClauses ??= new OwnedList<QuotedStringLiteral>(this);
    }

    public override String NodeName => StringResolver.GetString(-322550584);

    /// <summary>
    /// The order is Target, Source, Condition, Output, then all MatchClauses, then all
    /// NotMatchClauses, then the base children. For example, a MERGE with two match clauses and one
    /// not-match clause yields up to four single visits followed by three list visits.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }
        if (Output != null)
        {
            visitor.Visit(Output);
        }
        if (MatchClauses != null)
        {
            foreach (BetweenPredicate2 child in MatchClauses)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        if (NotMatchClauses != null)
        {
            foreach (QuotedStringLiteral child in NotMatchClauses)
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
/// Derives from the Db2 Statement base, so the closing base.AcceptChildren call runs that base's
/// traversal after the four slots.
/// </summary>
internal sealed class AccessControlStatement : Parser.Db2.Ast.Statement
{
    private QualifiedName2? _grantee;
    private DataTypeNode? _objectName;
    private Parser.Db2.Ast.Expression? _firstArgument;
    private Parser.Db2.Ast.Expression? _secondArgument;

    public AccessControlStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal QualifiedName2? Grantee
    {
        get => _grantee;
        set { _grantee = value; value?.SetParentNode(this); }
    }

    [Child]
    internal DataTypeNode? ObjectName
    {
        get => _objectName;
        set { _objectName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal Parser.Db2.Ast.Expression? FirstArgument
    {
        get => _firstArgument;
        set { _firstArgument = value; value?.SetParentNode(this); }
    }

    [Child]
    internal Parser.Db2.Ast.Expression? SecondArgument
    {
        get => _secondArgument;
        set { _secondArgument = value; value?.SetParentNode(this); }
    }

    public override String NodeName => StringResolver.GetString(-322514882);

    /// <summary>
    /// Visits Grantee, ObjectName, FirstArgument, then SecondArgument, skipping null slots; the two
    /// arguments are visited in slot order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Grantee != null)
        {
            visitor.Visit(Grantee);
        }
        if (ObjectName != null)
        {
            visitor.Visit(ObjectName);
        }
        if (FirstArgument != null)
        {
            visitor.Visit(FirstArgument);
        }
        if (SecondArgument != null)
        {
            visitor.Visit(SecondArgument);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class CreateUserStatement : Parser.Teradata.Ast.Statement
{
    /// <summary>
    /// User object kind is a plain value set through SetKind; it is not visited and holds the enum
    /// default until it is set.
    /// </summary>
    private Parser.Teradata.UserObjectKind _kind;
    private OwnedList<DatabaseOptions>? _clauses;
    private QualifiedNameExpression? _name;

    public CreateUserStatement(TextRange range) : base(range)
    {
    }

    internal Parser.Teradata.UserObjectKind GetKind()
    {
        return _kind;
    }

    internal void SetKind(Parser.Teradata.UserObjectKind kind)
    {
        _kind = kind;
    }

    [Child]
    internal QualifiedNameExpression? Name
    {
        get => _name;
        set { _name = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<DatabaseOptions> Clauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _clauses ??= new OwnedList<DatabaseOptions>(this);
    }

    public override String NodeName => StringResolver.GetString(-322619479);

    /// <summary>
    /// Visits Name first, then each non-null clause in list order, then the Teradata statement base
    /// children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }
        if (Clauses != null)
        {
            foreach (DatabaseOptions child in Clauses)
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

internal sealed class IfStatement2 : Statement
{
    private OwnedList<AlterWorkloadGroupItemNode>? _branches;
    private SimpleName? _condition;
    private SimpleName? _body;

    public IfStatement2(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName? Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<AlterWorkloadGroupItemNode> Branches
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _branches ??= new OwnedList<AlterWorkloadGroupItemNode>(this);
    }

    public override String NodeName => StringResolver.GetString(-322552802);

    /// <summary>
    /// Visits Condition, then Body, then every non-null Branches entry in list order, so the first
    /// condition and body always come before any further branch.
    /// </summary>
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
        if (Branches != null)
        {
            foreach (AlterWorkloadGroupItemNode child in Branches)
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

internal sealed class GrantStatement : Parser.Db2.Ast.Statement
{
    /// <summary>
    /// The grant type, target type and grant-option flag are plain values with get and set methods;
    /// none of them take part in traversal, and each holds its default until set.
    /// </summary>
    private Parser.Db2.GrantType _grantType;
    private Parser.Db2.GrantTargetType _targetType;
    private Boolean _grantOption;
    private OwnedList<GrantStatement2>? _permissions;
    private OwnedList<GrantItem>? _objects;
    private QualifiedName2? _principal;

    public GrantStatement(TextRange range) : base(range)
    {
    }

    internal Parser.Db2.GrantType GetGrantType()
    {
        return _grantType;
    }

    internal void SetGrantType(Parser.Db2.GrantType grantType)
    {
        _grantType = grantType;
    }

    internal Parser.Db2.GrantTargetType GetTargetType()
    {
        return _targetType;
    }

    internal void SetTargetType(Parser.Db2.GrantTargetType targetType)
    {
        _targetType = targetType;
    }

    /// <summary>
    /// Returns false until SetGrantOption(true) is called.
    /// </summary>
    internal Boolean HasGrantOption()
    {
        return _grantOption;
    }

    internal void SetGrantOption(Boolean grantOption)
    {
        _grantOption = grantOption;
    }

    [Child]
    internal QualifiedName2? Principal
    {
        get => _principal;
        set { _principal = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<GrantStatement2> Permissions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _permissions ??= new OwnedList<GrantStatement2>(this);
    }

    [Child]
    internal OwnedList<GrantItem> Objects
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _objects ??= new OwnedList<GrantItem>(this);
    }

    public override String NodeName => StringResolver.GetString(-322513090);

    /// <summary>
    /// Principal is visited first, then every permission, then every object, each list in its own
    /// order with null entries skipped, and finally the Db2 statement base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Principal != null)
        {
            visitor.Visit(Principal);
        }
        if (Permissions != null)
        {
            foreach (GrantStatement2 child in Permissions)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        if (Objects != null)
        {
            foreach (GrantItem child in Objects)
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
