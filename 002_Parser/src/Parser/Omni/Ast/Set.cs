/*
 * Represents a SET statement that covers many forms in one node: a SetType value, several enum
 * settings, and many optional expression, identifier and array children. No check here ties Type
 * to which members are filled, so any combination may be present. Every child property links its
 * value, or each non-null array element, to this node as it is initialized. AcceptChildren visits
 * the single-valued children in declaration order, then the Assignments, MutatorMethodParameters
 * and OnOffItems arrays, then defers to the base class.
 */
namespace Parser.Omni.Ast;

public sealed class Set : Statement
{
    /// <summary>
    /// This and the readonly fields below hold enum settings written only through init accessors.
    /// None of them is a node, so none is linked or visited, and each keeps its zero value when
    /// omitted.
    /// </summary>
    private readonly AssignmentOperatorType _operatorType;

    private readonly SetType          _type;
    private readonly SetScope         _setScope;
    private readonly OnOff            _identityInsert;
    private readonly OnOff            _statistics;
    private readonly OnOff            _onOffItemsValue;
    private readonly DeadlockPriorityType _deadlockPriority;
    private readonly TransactionIsolation _isolationLevel;
    private readonly DateFormatType  _dateFormat;

    /// <summary>
    /// Child nodes; each is linked to this node by its property's init accessor, and a null field
    /// means that part was not given.
    /// </summary>
    private AssignmentStatement[]?  _assignments;
    private Expression?             _localVarExpression;
    private FullName?               _identityInsertTable;
    private Identifier?             _mutatorMethod;
    private Expression?             _lockTimeout;
    private Expression?             _language;
    private Identifier?             _variable;
    private Expression?             _rowCountExpression;
    private Expression?             _contextInfoExpression;
    private Expression?             _dateFirstExpression;
    private Expression?             _deadlockPriorityExpression;
    private Expression?             _fipsFlaggerExpression;
    private Expression?             _queryGovernorCostLimit;
    private Expression?             _textSize;
    private Expression[]?           _mutatorMethodParameters;
    private SetOnOffItem[]?         _onOffItems;

    public Set( TextRange textRange ) : base( textRange ) { }

    /// <summary>
    /// Declared first, yet AcceptChildren visits these after all single-valued children; each
    /// non-null element is linked to this node.
    /// </summary>
    [Child]
    public AssignmentStatement[]? Assignments
    {
        get => _assignments;
        init
        {
            _assignments = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    /// <summary>
    /// A plain value stored alongside Assignments; it is not visited.
    /// </summary>
    public AssignmentOperatorType OperatorType
    {
        get => _operatorType;
        init => _operatorType = value;
    }

    /// <summary>
    /// Defaults to the enum's zero value if omitted; this class never reads it.
    /// </summary>
    public SetType Type
    {
        get => _type;
        init => _type = value;
    }

    public SetScope SetScope
    {
        get => _setScope;
        init => _setScope = value;
    }

    /// <summary>
    /// An expression child, distinct from the Variable identifier below; both are visited, and this
    /// one comes first of all children.
    /// </summary>
    [Child]
    public Expression? LocalVarExpression
    {
        get => _localVarExpression;
        init
        {
            _localVarExpression = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Paired with the IdentityInsert value below: the table is a visited child, while the on/off
    /// value is a plain field.
    /// </summary>
    [Child]
    public FullName? IdentityInsertTable
    {
        get => _identityInsertTable;
        init
        {
            _identityInsertTable = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Its arguments live separately in MutatorMethodParameters, which is visited only after all
    /// single-valued children. A visitor therefore does not see the method name and its arguments
    /// next to each other.
    /// </summary>
    [Child]
    public Identifier? MutatorMethod
    {
        get => _mutatorMethod;
        init
        {
            _mutatorMethod = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Plain value, not a node; it can only be read through this property.
    /// </summary>
    public OnOff IdentityInsert
    {
        get => _identityInsert;
        init => _identityInsert = value;
    }

    [Child]
    public Expression? LockTimeout
    {
        get => _lockTimeout;
        init
        {
            _lockTimeout = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Expression? Language
    {
        get => _language;
        init
        {
            _language = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Identifier? Variable
    {
        get => _variable;
        init
        {
            _variable = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Expression? RowCountExpression
    {
        get => _rowCountExpression;
        init
        {
            _rowCountExpression = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Expression? ContextInfoExpression
    {
        get => _contextInfoExpression;
        init
        {
            _contextInfoExpression = value;
            value?.SetParentNode( this );
        }
    }

    public OnOff Statistics
    {
        get => _statistics;
        init => _statistics = value;
    }

    [Child]
    public Expression? DateFirstExpression
    {
        get => _dateFirstExpression;
        init
        {
            _dateFirstExpression = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Expression form next to the DeadlockPriority value; both can be set, and only the expression
    /// is visited.
    /// </summary>
    [Child]
    public Expression? DeadlockPriorityExpression
    {
        get => _deadlockPriorityExpression;
        init
        {
            _deadlockPriorityExpression = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Expression? FipsFlaggerExpression
    {
        get => _fipsFlaggerExpression;
        init
        {
            _fipsFlaggerExpression = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Expression? QueryGovernorCostLimit
    {
        get => _queryGovernorCostLimit;
        init
        {
            _queryGovernorCostLimit = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Expression? TextSize
    {
        get => _textSize;
        init
        {
            _textSize = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// A single on/off value stored apart from the OnOffItems array; it is not applied to those
    /// items here.
    /// </summary>
    public OnOff OnOffItemsValue
    {
        get => _onOffItemsValue;
        init => _onOffItemsValue = value;
    }

    public DeadlockPriorityType DeadlockPriority
    {
        get => _deadlockPriority;
        init => _deadlockPriority = value;
    }

    public TransactionIsolation IsolationLevel
    {
        get => _isolationLevel;
        init => _isolationLevel = value;
    }

    public DateFormatType DateFormat
    {
        get => _dateFormat;
        init => _dateFormat = value;
    }

    /// <summary>
    /// Elements are linked one by one; a null array or null entries yield no links and no visits.
    /// </summary>
    [Child]
    public Expression[]? MutatorMethodParameters
    {
        get => _mutatorMethodParameters;
        init
        {
            _mutatorMethodParameters = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    /// <summary>
    /// Visited last of all children, after MutatorMethodParameters.
    /// </summary>
    [Child]
    public SetOnOffItem[]? OnOffItems
    {
        get => _onOffItems;
        init
        {
            _onOffItems = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    public override string NodeName => nameof( Set );

    /// <summary>
    /// The thirteen single-valued children come first in declaration order, then Assignments,
    /// MutatorMethodParameters and OnOffItems, each skipping null entries. A Set with only
    /// Assignments filled yields exactly those assignment visits before the base call.
    /// </summary>
    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( LocalVarExpression != null ) visitor.Visit( LocalVarExpression );
        if( IdentityInsertTable != null ) visitor.Visit( IdentityInsertTable );
        if( MutatorMethod != null ) visitor.Visit( MutatorMethod );
        if( LockTimeout != null ) visitor.Visit( LockTimeout );
        if( Language != null ) visitor.Visit( Language );
        if( Variable != null ) visitor.Visit( Variable );
        if( RowCountExpression != null ) visitor.Visit( RowCountExpression );
        if( ContextInfoExpression != null ) visitor.Visit( ContextInfoExpression );
        if( DateFirstExpression != null ) visitor.Visit( DateFirstExpression );
        if( DeadlockPriorityExpression != null ) visitor.Visit( DeadlockPriorityExpression );
        if( FipsFlaggerExpression != null ) visitor.Visit( FipsFlaggerExpression );
        if( QueryGovernorCostLimit != null ) visitor.Visit( QueryGovernorCostLimit );
        if( TextSize != null ) visitor.Visit( TextSize );

        // The arrays come after every single-valued child, and each is walked in its own array
        // order.
        if( Assignments != null )
        {
            foreach( var c in Assignments )
            {
                if( c != null ) visitor.Visit( c );
            }
        }
        if( MutatorMethodParameters != null )
        {
            foreach( var n in MutatorMethodParameters )
            {
                if( n != null ) visitor.Visit( n );
            }
        }
        if( OnOffItems != null )
        {
            foreach( var x in OnOffItems )
            {
                if( x != null ) visitor.Visit( x );
            }
        }

        base.AcceptChildren( ref visitor );
    }
}
