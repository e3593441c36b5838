/*
 * Holds the parsed parts of an ALTER AVAILABILITY GROUP statement as a syntax tree node: a kind
 * value, thirteen optional single children and two lists of children. Each child setter stores the
 * child and then marks this statement as its parent, so the tree can be walked upward from any
 * child. The two lists are created on first read and owned by this node. AcceptChildren hands
 * every present child to a visitor in one fixed order and then lets the base class visit its own
 * children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Represents an <c>ALTER AVAILABILITY GROUP</c> statement.
/// </summary>
internal sealed class AlterAvailabilityGroupStatement : Statement
{
    /// <summary>
    /// Plain value, not a child node: it is never parented or visited, and it holds the enum's
    /// default value until SetGroupType is called.
    /// </summary>
    private AlterAvailabilityGroupType _groupType;
    /// <summary>
    /// Null until Replicas is first read; AcceptChildren reads the property, so the field is filled
    /// whenever the node is visited.
    /// </summary>
    private OwnedList<PairNode2> _replicas;
    private OwnedList<ClauseWithItems> _databases;
    private SimpleName? _groupName;
    private CaseExpression? _action;
    private QuotedStringLiteral? _serverName;
    private QuotedStringLiteral? _databaseName;
    private QuotedStringLiteral? _endpointName;
    private QuotedStringLiteral? _mode;
    private SimpleName? _listener;
    private SimpleName? _endpoint;
    private QuotedStringLiteral? _login;
    private ValuesClause2? _options;
    private ListenerOptionClause? _timeout;
    private RoleNode? _role;
    private AlterDatabaseOptionsNode? _condition;

    /// <summary>
    /// Initializes a new instance of the <see cref="AlterAvailabilityGroupStatement"/> class.
    /// </summary>
    /// <param name="range">The range of the node in the source input.</param>
    public AlterAvailabilityGroupStatement(TextRange range)
        : base(range)
    {
        // left blank
    }

    /// <summary>
    /// Returns the kind set by SetGroupType; nothing in this class reads it, so it does not change
    /// which children are visited.
    /// </summary>
    internal AlterAvailabilityGroupType GetGroupType()
        => _groupType;

    internal void SetGroupType(AlterAvailabilityGroupType groupType)
        => _groupType = groupType;

    [Child]
    internal SimpleName? GroupName
    {
        get => _groupName;
        // Stores the new child before parenting it; assigning null clears the slot and sets no
        // parent.
        set
        {
            _groupName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal CaseExpression? Action
    {
        get => _action;
        set
        {
            _action = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral? ServerName
    {
        get => _serverName;
        set
        {
            _serverName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral? DatabaseName
    {
        get => _databaseName;
        set
        {
            _databaseName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral? EndpointName
    {
        get => _endpointName;
        set
        {
            _endpointName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral? Mode
    {
        get => _mode;
        set
        {
            _mode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? Listener
    {
        get => _listener;
        set
        {
            _listener = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? Endpoint
    {
        get => _endpoint;
        set
        {
            _endpoint = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral? Login
    {
        get => _login;
        set
        {
            _login = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ValuesClause2? Options
    {
        get => _options;
        set
        {
            _options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ListenerOptionClause? Timeout
    {
        get => _timeout;
        set
        {
            _timeout = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal RoleNode? Role
    {
        get => _role;
        set
        {
            _role = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal AlterDatabaseOptionsNode? Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<PairNode2> Replicas
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            // The first read builds an empty list with this statement as owner and caches it, so
            // the getter never returns null and every later read returns the same list.
            return _replicas ?? (_replicas = new OwnedList<PairNode2>(this));
        }
    }

    [Child]
    internal OwnedList<ClauseWithItems> Databases
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return _databases ?? (_databases = new OwnedList<ClauseWithItems>(this));
        }
    }

    public override string NodeName => nameof(AlterAvailabilityGroupStatement);

    /// <summary>
    /// Visits the single children in the order GroupName, Action, ServerName, DatabaseName,
    /// EndpointName, Mode, Listener, Endpoint, Login, Options, Timeout, Role, Condition, then each
    /// replica, then each database; visitors that depend on order see them this way, and absent
    /// children are skipped rather than visited as null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (GroupName is not null)
        {
            visitor.Visit(GroupName);
        }

        if (Action is not null)
        {
            visitor.Visit(Action);
        }

        if (ServerName is not null)
        {
            visitor.Visit(ServerName);
        }

        if (DatabaseName is not null)
        {
            visitor.Visit(DatabaseName);
        }

        if (EndpointName is not null)
        {
            visitor.Visit(EndpointName);
        }

        if (Mode is not null)
        {
            visitor.Visit(Mode);
        }

        if (Listener is not null)
        {
            visitor.Visit(Listener);
        }

        if (Endpoint is not null)
        {
            visitor.Visit(Endpoint);
        }

        if (Login is not null)
        {
            visitor.Visit(Login);
        }

        if (Options is not null)
        {
            visitor.Visit(Options);
        }

        if (Timeout is not null)
        {
            visitor.Visit(Timeout);
        }

        if (Role is not null)
        {
            visitor.Visit(Role);
        }

        if (Condition is not null)
        {
            visitor.Visit(Condition);
        }

        if (Replicas is not null)
        {
            foreach (var child in Replicas)
            {
                // Null entries in the list are skipped, so a list holding a null does not reach
                // the visitor.
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }

        // Databases come after replicas, so a visitor sees every replica before any database.
        if (Databases is not null)
        {
            foreach (var child in Databases)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }

        // The base class's children are visited only after all of this statement's own children.
        base.AcceptChildren(ref visitor);
    }
}
