/*
 * Defines syntax tree nodes for several SQL dialects, plus small wrapper and table-reference
 * nodes. Each child sits in a private field whose setter stores the value and, if it is not null,
 * makes this node its parent through SetParentNode. List children are OwnedList instances created
 * on first read, with this node as owner. AcceptChildren passes each non-null child to the visitor
 * in a fixed order, with lists last, and then calls the base implementation. Flags and enums kept
 * through Get/Set methods are plain state that is never visited.
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Represents a WAITFOR statement. WaitForType is a plain field behind a get/set method pair, so
/// visitors never see it. The five child slots are all optional, and any combination of them may be
/// null.
/// </summary>
internal sealed class WaitForStatement : Parser.TSQL.Base.Ast.Statement
{
    private WaitForType _waitForType;

    private SqlExpression? _target;
    private SqlExpression? _condition;
    private ForStatement? _timeout;
    private TwoPartStatement2? _delay;
    private SqlExpression? _body;

    /// <summary>
    /// The constructor only records the source text range; every child starts as null until
    /// assigned through its property.
    /// </summary>
    public WaitForStatement(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// SQL - Property WaitForType
    /// </summary>
    /// <returns>The value of the WaitForType property.</returns>
    internal WaitForType GetWaitForType() => _waitForType;

    /// <summary>
    /// SQL - Property WaitForType
    /// </summary>
    /// <param name="value">Value to set for the WaitForType property.</param>
    internal void SetWaitForType(WaitForType value) => _waitForType = value;

    /// <summary>
    /// SQL - Property Target
    /// </summary>
    [Child]
    internal SqlExpression? Target
    {
        get => _target;
        // Storing the child and setting its parent happen together in this setter. A null value
        // only clears the field and makes no parent call.
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Condition
    /// </summary>
    [Child]
    internal SqlExpression? Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Timeout
    /// </summary>
    [Child]
    internal ForStatement? Timeout
    {
        get => _timeout;
        set
        {
            _timeout = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Delay
    /// </summary>
    [Child]
    internal TwoPartStatement2? Delay
    {
        get => _delay;
        set
        {
            _delay = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Body
    /// </summary>
    [Child]
    internal SqlExpression? Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322546789);

    /// <summary>
    /// Visits children in the fixed order Target, Condition, Timeout, Delay, Body, skipping nulls,
    /// and only then the base class children. A visitor that records order sees this sequence
    /// whatever order the parts had in the source text.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null) visitor.Visit(Target);
        if (Condition != null) visitor.Visit(Condition);
        if (Timeout != null) visitor.Visit(Timeout);
        if (Delay != null) visitor.Visit(Delay);
        if (Body != null) visitor.Visit(Body);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds a single optional SqlExpression child. Visiting it visits that child, if set, before the
/// base children.
/// </summary>
internal sealed class WrapperNode2 : AstNode
{
    private SqlExpression? _inner;

    public WrapperNode2(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// SQL - Property Inner
    /// </summary>
    [Child]
    internal SqlExpression? Inner
    {
        get => _inner;
        set
        {
            _inner = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322557030);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null) visitor.Visit(Inner);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A DB2 GOTO statement whose only child is the target label.
/// </summary>
internal sealed class Db2GotoStatement : Parser.Db2.Ast.Statement
{
    private IdentifierExpression? _label;

    public Db2GotoStatement(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Builds a new Omni Goto on each call, reusing this node's TextRange and converting Label with
    /// ToOmniIdentifier. Nothing is cached, so two calls give two separate nodes that share the
    /// same range.
    /// </summary>
    internal Parser.Omni.Ast.Goto ToOmniGoto() => new Parser.Omni.Ast.Goto(TextRange) { LabelName = Label.ToOmniIdentifier() };

    /// <summary>
    /// SQL - Property Label
    /// </summary>
    [Child]
    internal IdentifierExpression? Label
    {
        get => _label;
        set
        {
            _label = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322516515);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Label != null) visitor.Visit(Label);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Represents an index definition. OptionType and CompressionType are enum values behind Get/Set
/// pairs and are not visited. The other slots are optional single children, and Columns and
/// IncludeColumns are two separate PairNode11 lists.
/// </summary>
internal sealed class IndexDefinition : AstNode
{
    private IndexOptionType _optionType;
    private DataCompressionType _compressionType;
    /// <summary>
    /// The two list backing fields stay null until the matching property is first read.
    /// </summary>
    private OwnedList<PairNode11>? _columns;
    private OwnedList<PairNode11>? _includeColumns;

    private SqlExpression? _table;
    /// <summary>
    /// Most option slots share the OnOffOptionNode type, so a node assigned to the wrong slot
    /// raises no type error. Only the property name tells these slots apart.
    /// </summary>
    private OnOffOptionNode? _primaryKey;
    private OnOffOptionNode? _partition;
    private OnOffOptionNode? _filegroup;
    private OnOffOptionNode? _filestream;
    private OnOffOptionNode? _compression;
    private OnOffOptionNode? _sort;
    private OnOffOptionNode? _fillfactor;
    private OnOffOptionNode? _padding;
    private OnOffOptionNode? _ignoreDup;
    private OnOffOptionNode? _lockOption;
    private OnOffOptionNode? _rebuild;
    private SqlExpression? _dataSpace;
    private SqlExpression? _storage;
    private OnOffOptionNode? _whereClause;
    private SqlExpression? _collation;
    private AbortAfterWaitStatement? _schema;

    public IndexDefinition(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Tsql - Property OptionType
    /// </summary>
    /// <returns>The value of the OptionType property.</returns>
    internal IndexOptionType GetOptionType() => _optionType;

    /// <summary>
    /// Tsql - Property OptionType
    /// </summary>
    /// <param name="value">Value to set for the OptionType property.</param>
    internal void SetOptionType(IndexOptionType value) => _optionType = value;

    /// <summary>
    /// Tsql - Property CompressionType
    /// </summary>
    /// <returns>The value of the CompressionType property.</returns>
    internal DataCompressionType GetCompressionType() => _compressionType;

    /// <summary>
    /// Tsql - Property CompressionType
    /// </summary>
    /// <param name="value">Value to set for the CompressionType property.</param>
    internal void SetCompressionType(DataCompressionType value) => _compressionType = value;

    /// <summary>
    /// Tsql - Property Table
    /// </summary>
    [Child]
    internal SqlExpression? Table
    {
        get => _table;
        set
        {
            _table = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property PrimaryKey
    /// </summary>
    [Child]
    internal OnOffOptionNode? PrimaryKey
    {
        get => _primaryKey;
        set
        {
            _primaryKey = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Partition
    /// </summary>
    [Child]
    internal OnOffOptionNode? Partition
    {
        get => _partition;
        set
        {
            _partition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Filegroup
    /// </summary>
    [Child]
    internal OnOffOptionNode? Filegroup
    {
        get => _filegroup;
        set
        {
            _filegroup = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Filestream
    /// </summary>
    [Child]
    internal OnOffOptionNode? Filestream
    {
        get => _filestream;
        set
        {
            _filestream = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Compression
    /// </summary>
    [Child]
    internal OnOffOptionNode? Compression
    {
        get => _compression;
        set
        {
            _compression = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Sort
    /// </summary>
    [Child]
    internal OnOffOptionNode? Sort
    {
        get => _sort;
        set
        {
            _sort = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Fillfactor
    /// </summary>
    [Child]
    internal OnOffOptionNode? Fillfactor
    {
        get => _fillfactor;
        set
        {
            _fillfactor = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Padding
    /// </summary>
    [Child]
    internal OnOffOptionNode? Padding
    {
        get => _padding;
        set
        {
            _padding = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property IgnoreDup
    /// </summary>
    [Child]
    internal OnOffOptionNode? IgnoreDup
    {
        get => _ignoreDup;
        set
        {
            _ignoreDup = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property LockOption
    /// </summary>
    [Child]
    internal OnOffOptionNode? LockOption
    {
        get => _lockOption;
        set
        {
            _lockOption = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Rebuild
    /// </summary>
    [Child]
    internal OnOffOptionNode? Rebuild
    {
        get => _rebuild;
        set
        {
            _rebuild = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property DataSpace
    /// </summary>
    [Child]
    internal SqlExpression? DataSpace
    {
        get => _dataSpace;
        set
        {
            _dataSpace = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Storage
    /// </summary>
    [Child]
    internal SqlExpression? Storage
    {
        get => _storage;
        set
        {
            _storage = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property WhereClause
    /// </summary>
    [Child]
    internal OnOffOptionNode? WhereClause
    {
        get => _whereClause;
        set
        {
            _whereClause = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Collation
    /// </summary>
    [Child]
    internal SqlExpression? Collation
    {
        get => _collation;
        set
        {
            _collation = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Schema
    /// </summary>
    [Child]
    internal AbortAfterWaitStatement? Schema
    {
        get => _schema;
        set
        {
            _schema = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Tsql - Property Columns
    /// </summary>
    [Child]
    internal OwnedList<PairNode11> Columns
    {
        // The ??= creates the list on first access, owned by this node, and returns that same
        // instance afterwards. Callers can therefore add items without a null check, and merely
        // reading the property allocates an empty list.
        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new OwnedList<PairNode11>(this);
    }

    /// <summary>
    /// Tsql - Property IncludeColumns
    /// </summary>
    [Child]
    internal OwnedList<PairNode11> IncludeColumns
    {
        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _includeColumns ??= new OwnedList<PairNode11>(this);
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322538661);

    /// <summary>
    /// Visits the seventeen single-child slots in the order they are declared, from Table to
    /// Schema. It then visits each item of Columns, then each item of IncludeColumns, and finally
    /// the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null) visitor.Visit(Table);
        if (PrimaryKey != null) visitor.Visit(PrimaryKey);
        if (Partition != null) visitor.Visit(Partition);
        if (Filegroup != null) visitor.Visit(Filegroup);
        if (Filestream != null) visitor.Visit(Filestream);
        if (Compression != null) visitor.Visit(Compression);
        if (Sort != null) visitor.Visit(Sort);
        if (Fillfactor != null) visitor.Visit(Fillfactor);
        if (Padding != null) visitor.Visit(Padding);
        if (IgnoreDup != null) visitor.Visit(IgnoreDup);
        if (LockOption != null) visitor.Visit(LockOption);
        if (Rebuild != null) visitor.Visit(Rebuild);
        if (DataSpace != null) visitor.Visit(DataSpace);
        if (Storage != null) visitor.Visit(Storage);
        if (WhereClause != null) visitor.Visit(WhereClause);
        if (Collation != null) visitor.Visit(Collation);
        if (Schema != null) visitor.Visit(Schema);
        // Reading Columns goes through the lazy getter, so this check always finds a list, and
        // visiting a node allocates an empty list for any list slot never used. Null items inside
        // the list are skipped.
        if (Columns != null)
            foreach (var item in Columns)
                if (item != null) visitor.Visit(item);
        if (IncludeColumns != null)
            foreach (var item in IncludeColumns)
                if (item != null) visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A Teradata CALL statement: an optional target identifier plus a lazily created list of Teradata
/// expression arguments.
/// </summary>
internal sealed class TeradataCallStatement : Parser.Teradata.Ast.Statement
{
    private OwnedList<Parser.Teradata.Ast.Expression>? _arguments;
    private IdentifierNode? _target;

    public TeradataCallStatement(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// SQL - Property Target
    /// </summary>
    [Child]
    internal IdentifierNode? Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Arguments
    /// </summary>
    [Child]
    internal OwnedList<Parser.Teradata.Ast.Expression> Arguments
    {
        // Created on first read with this statement as owner. AcceptChildren also reads it, so
        // every visited CALL node ends up holding a list even when it has no arguments.
        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _arguments ??= new OwnedList<Parser.Teradata.Ast.Expression>(this);
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322619395);

    /// <summary>
    /// The target is visited before the arguments, and the arguments follow in list order, skipping
    /// null entries.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null) visitor.Visit(Target);
        if (Arguments != null)
            foreach (var item in Arguments)
                if (item != null) visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds a table identifier, an optional string-literal child and an IsTemporary flag. The flag is
/// plain state behind Get/Set and is not part of the visit.
/// </summary>
internal sealed class TableReference2 : AstNode
{
    private bool _isTemporary;
    private IdentifierNode? _table;
    private StringLiteral2? _options;

    public TableReference2(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// SQL - Property IsTemporary
    /// </summary>
    /// <returns>The value of the IsTemporary property.</returns>
    internal bool GetIsTemporary() => _isTemporary;

    /// <summary>
    /// SQL - Property IsTemporary
    /// </summary>
    /// <param name="value">Value to set for the IsTemporary property.</param>
    internal void SetIsTemporary(bool value) => _isTemporary = value;

    /// <summary>
    /// SQL - Property Table
    /// </summary>
    [Child]
    internal IdentifierNode? Table
    {
        get => _table;
        set
        {
            _table = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Options
    /// </summary>
    [Child]
    internal StringLiteral2? Options
    {
        get => _options;
        set
        {
            _options = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322621254);

    /// <summary>
    /// Table is visited before Options, and both come before the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null) visitor.Visit(Table);
        if (Options != null) visitor.Visit(Options);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A Teradata node pairing one optional condition expression with an ordered, lazily created
/// statement list.
/// </summary>
internal sealed class ConditionalBlock : AstNode
{
    private OwnedList<Parser.Teradata.Ast.Statement>? _statements;
    private Parser.Teradata.Ast.Expression? _condition;

    public ConditionalBlock(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// SQL - Property Condition
    /// </summary>
    [Child]
    internal Parser.Teradata.Ast.Expression? Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Statements
    /// </summary>
    [Child]
    internal OwnedList<Parser.Teradata.Ast.Statement> Statements
    {
        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _statements ??= new OwnedList<Parser.Teradata.Ast.Statement>(this);
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322514299);

    /// <summary>
    /// Condition is visited before any statement, and the statements follow in list order. Null
    /// entries are skipped, and reading Statements creates the list if it does not exist yet.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null) visitor.Visit(Condition);
        if (Statements != null)
            foreach (var item in Statements)
                if (item != null) visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// An option statement that holds a list of FullyQualifiedNameNode entries and an IsEnabled flag.
/// Only the list is visited; the flag is stored state only.
/// </summary>
internal sealed class OptionStatement : Parser.TSQL.Base.Ast.Statement
{
    private bool _isEnabled;
    private OwnedList<FullyQualifiedNameNode>? _options;

    public OptionStatement(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// SQL - Property IsEnabled
    /// </summary>
    /// <returns>The value of the IsEnabled property.</returns>
    internal bool GetIsEnabled() => _isEnabled;

    /// <summary>
    /// SQL - Property IsEnabled
    /// </summary>
    /// <param name="value">Value to set for the IsEnabled property.</param>
    internal void SetIsEnabled(bool value) => _isEnabled = value;

    /// <summary>
    /// SQL - Property Options
    /// </summary>
    [Child]
    internal OwnedList<FullyQualifiedNameNode> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _options ??= new OwnedList<FullyQualifiedNameNode>(this);
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322536495);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Options != null)
            foreach (var item in Options)
                if (item != null) visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A Teradata routine definition. Four boolean flags and the RoutineKind value are stored through
/// Get/Set pairs and never visited. The child slots are an input and an output DataTypeNode2, Body
/// and Returns names, and a lazily created Parameters list.
/// </summary>
internal sealed class RoutineDefinition : Parser.Teradata.Ast.Statement
{
    private bool _isReplace;
    private bool _isDeterministic;
    private Parser.Teradata.RoutineKind _kind;
    private bool _isConstant;
    private bool _isSecure;
    private OwnedList<DataTypeNode2>? _parameters;
    private DataTypeNode2? _inputParameter;
    private DataTypeNode2? _outputParameter;
    private QualifiedNameExpression? _body;
    private QualifiedNameExpression? _returns;

    public RoutineDefinition(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// SQL - Property IsReplace
    /// </summary>
    /// <returns>The value of the IsReplace property.</returns>
    internal bool GetIsReplace() => _isReplace;

    /// <summary>
    /// SQL - Property IsReplace
    /// </summary>
    /// <param name="value">Value to set for the IsReplace property.</param>
    internal void SetIsReplace(bool value) => _isReplace = value;

    /// <summary>
    /// SQL - Property IsDeterministic
    /// </summary>
    /// <returns>The value of the IsDeterministic property.</returns>
    internal bool GetIsDeterministic() => _isDeterministic;

    /// <summary>
    /// SQL - Property IsDeterministic
    /// </summary>
    /// <param name="value">Value to set for the IsDeterministic property.</param>
    internal void SetIsDeterministic(bool value) => _isDeterministic = value;

    /// <summary>
    /// SQL - Property Kind
    /// </summary>
    /// <returns>The value of the Kind property.</returns>
    internal Parser.Teradata.RoutineKind GetKind() => _kind;

    /// <summary>
    /// SQL - Property Kind
    /// </summary>
    /// <param name="value">Value to set for the Kind property.</param>
    internal void SetKind(Parser.Teradata.RoutineKind value) => _kind = value;

    /// <summary>
    /// SQL - Property IsConstant
    /// </summary>
    /// <returns>The value of the IsConstant property.</returns>
    internal bool GetIsConstant() => _isConstant;

    /// <summary>
    /// SQL - Property IsConstant
    /// </summary>
    /// <param name="value">Value to set for the IsConstant property.</param>
    internal void SetIsConstant(bool value) => _isConstant = value;

    /// <summary>
    /// SQL - Property IsSecure
    /// </summary>
    /// <returns>The value of the IsSecure property.</returns>
    internal bool GetIsSecure() => _isSecure;

    /// <summary>
    /// SQL - Property IsSecure
    /// </summary>
    /// <param name="value">Value to set for the IsSecure property.</param>
    internal void SetIsSecure(bool value) => _isSecure = value;

    /// <summary>
    /// SQL - Property InputParameter
    /// </summary>
    [Child]
    internal DataTypeNode2? InputParameter
    {
        get => _inputParameter;
        set
        {
            _inputParameter = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property OutputParameter
    /// </summary>
    [Child]
    internal DataTypeNode2? OutputParameter
    {
        get => _outputParameter;
        set
        {
            _outputParameter = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Body
    /// </summary>
    [Child]
    internal QualifiedNameExpression? Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Returns
    /// </summary>
    [Child]
    internal QualifiedNameExpression? Returns
    {
        get => _returns;
        set
        {
            _returns = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// SQL - Property Parameters
    /// </summary>
    [Child]
    internal OwnedList<DataTypeNode2> Parameters
    {
        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _parameters ??= new OwnedList<DataTypeNode2>(this);
    }

    /// <inheritdoc/>
    public override string NodeName => StringResolver.GetString(-322620435);

    /// <summary>
    /// Visit order differs from declaration order. InputParameter, OutputParameter, Body and
    /// Returns come first. The Parameters list, though declared before them, is visited last, just
    /// before the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (InputParameter != null) visitor.Visit(InputParameter);
        if (OutputParameter != null) visitor.Visit(OutputParameter);
        if (Body != null) visitor.Visit(Body);
        if (Returns != null) visitor.Visit(Returns);
        if (Parameters != null)
            foreach (var item in Parameters)
                if (item != null) visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
