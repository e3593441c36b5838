/*
 * Represents a procedure definition as a statement. It holds four flags and an execute-as kind as
 * plain values, three optional single children and four child lists. Each single-child setter
 * makes this node the child's parent, and each list is created on first read with this node as its
 * owner. AcceptChildren walks Block, Options and Value, then Parameters, ExecuteClauses,
 * OutParameters and Conditions in that fixed order, skipping nulls, and ends with the base
 * children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ProcedureDefinition2 : Statement
{
    /// <summary>
    /// The flags and the execute-as kind are not child nodes, so a visitor never sees them; they
    /// are reached only through their Get/Set pairs and start as false or as the enum's zero value.
    /// </summary>
    private bool _isEncrypted;
    private bool _isRecompiled;
    private ExecuteAsType _executeAs;
    private bool _isCalledOnNullInput;
    private bool _isForReplication;
    private OwnedList<SizeOptionsNode>? _parameters;
    private OwnedList<ClauseListNode3>? _executeClauses;
    private OwnedList<SizeOptionsNode>? _outParameters;
    private OwnedList<CreateDatabaseStatement>? _conditions;
    private FullyQualifiedNameNode? _block;
    private QuotedStringLiteral? _options;
    private SimpleName? _value;

    public ProcedureDefinition2(TextRange textRange) : base(textRange) { }

    internal bool GetIsEncrypted() => _isEncrypted;
    internal void SetIsEncrypted(bool value) => _isEncrypted = value;

    internal bool GetIsRecompiled() => _isRecompiled;
    internal void SetIsRecompiled(bool value) => _isRecompiled = value;

    internal ExecuteAsType GetExecuteAs() => _executeAs;
    internal void SetExecuteAs(ExecuteAsType value) => _executeAs = value;

    internal bool GetIsCalledOnNullInput() => _isCalledOnNullInput;
    internal void SetIsCalledOnNullInput(bool value) => _isCalledOnNullInput = value;

    internal bool GetIsForReplication() => _isForReplication;
    internal void SetIsForReplication(bool value) => _isForReplication = value;

    [Child]
    internal FullyQualifiedNameNode? Block
    {
        get => _block;
        set
        {
            _block = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral? Options
    {
        get => _options;
        set
        {
            _options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The ??= builds the list lazily and passes this node as owner, so items added later belong to
    /// this procedure. Parameters and OutParameters are separate lists of the same node type, and
    /// the walk keeps them apart.
    /// </summary>
    [Child]
    internal OwnedList<SizeOptionsNode> Parameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _parameters ??= new(this);
    }

    [Child]
    internal OwnedList<ClauseListNode3> ExecuteClauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _executeClauses ??= new(this);
    }

    [Child]
    internal OwnedList<SizeOptionsNode> OutParameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _outParameters ??= new(this);
    }

    [Child]
    internal OwnedList<CreateDatabaseStatement> Conditions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _conditions ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322535036);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Block != null)
            visitor.Visit(Block);

        if (Options != null)
            visitor.Visit(Options);

        if (Value != null)
            visitor.Visit(Value);

        // Reading the list properties here creates empty lists on a node that never had any, so
        // walking allocates them; null entries inside a list are skipped.
        foreach (SizeOptionsNode parameter in Parameters)
        {
            if (parameter != null)
                visitor.Visit(parameter);
        }

        foreach (ClauseListNode3 executeClause in ExecuteClauses)
        {
            if (executeClause != null)
                visitor.Visit(executeClause);
        }

        foreach (SizeOptionsNode outParameter in OutParameters)
        {
            if (outParameter != null)
                visitor.Visit(outParameter);
        }

        foreach (CreateDatabaseStatement condition in Conditions)
        {
            if (condition != null)
                visitor.Visit(condition);
        }

        base.AcceptChildren(ref visitor);
    }
}
