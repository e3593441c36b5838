/*
 * Defines the T-SQL statement node AssignmentNode7 and two Db2 statement nodes. Each keeps its
 * children in [Child] properties that set this node as parent, and visits them in a fixed order
 * before the base class. LoopNode also converts itself to the shared Omni Loop, mapping each
 * nested Db2 statement through AsOmniStatement and its labels through ToOmniIdentifier.
 * DisconnectNode's kind and all flag are plain settings, not children, so visitors skip them.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class AssignmentNode7 : Parser.TSQL.Base.Ast.Statement
{
    private FullyQualifiedNameNode name;
    private SqlExpression argument;

    public AssignmentNode7(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode Name
    {
        get
        {
            return name;
        }
        set
        {
            name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Argument
    {
        get
        {
            return argument;
        }
        set
        {
            argument = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322554851);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Name is visited before Argument; either may be null and is then skipped.
        if (Name is not null)
        {
            visitor.Visit(Name);
        }
        if (Argument is not null)
        {
            visitor.Visit(Argument);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class LoopNode : Parser.Db2.Ast.Statement, ILabelableStatement
{
    void ILabelableStatement.SetLabel(IdentifierExpression label) => Label = label;

    private OwnedList<Parser.Db2.Ast.Statement> statements;
    private IdentifierExpression label;
    private IdentifierExpression endLabel;

    public LoopNode(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Builds the Omni loop from three parts. The statement array keeps list order but drops every
    /// statement whose AsOmniStatement result is null, so five statements with two unconvertible
    /// ones give three, and an empty list gives an empty array. EndLabel is converted directly and
    /// stays null when absent. Label is wrapped in an Omni Label that keeps Label's own TextRange
    /// rather than the loop's.
    /// </summary>
    internal Parser.Omni.Ast.Loop ToOmniLoop()
    {
        var loop = new Parser.Omni.Ast.Loop(TextRange)
        {
            Statements = Statements
                .Select(statement => statement.AsOmniStatement())
                .Where(statement => statement != null)
                .ToArray(),
            EndLabel = EndLabel?.ToOmniIdentifier()
        };
        if (Label is not null)
        {
            loop.Label = new Parser.Omni.Ast.Label(Label.TextRange) { Name = Label.ToOmniIdentifier() };
        }
        return loop;
    }

    [Child]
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

    [Child]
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

    [Child]
    internal OwnedList<Parser.Db2.Ast.Statement> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return statements ??= new OwnedList<Parser.Db2.Ast.Statement>(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322516832);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Label and EndLabel are visited before Statements, so a visitor sees both labels before
        // any nested statement.
        if (Label is not null)
        {
            visitor.Visit(Label);
        }
        if (EndLabel is not null)
        {
            visitor.Visit(EndLabel);
        }
        if (Statements is not null)
        {
            foreach (var child in Statements)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class DisconnectNode : Parser.Db2.Ast.Statement
{
    private Parser.Db2.DisconnectKind kind;
    /// <summary>
    /// Kind and the all flag change only through SetKind and SetAll; until then they hold the
    /// enum's zero value and false.
    /// </summary>
    private bool all;
    private QualifiedName2 connection;

    public DisconnectNode(TextRange textRange) : base(textRange)
    {
    }

    internal Parser.Db2.DisconnectKind GetKind()
    {
        return kind;
    }

    internal void SetKind(Parser.Db2.DisconnectKind value)
    {
        kind = value;
    }

    internal bool GetAll()
    {
        return all;
    }

    internal void SetAll(bool value)
    {
        all = value;
    }

    [Child]
    internal QualifiedName2 Connection
    {
        get
        {
            return connection;
        }
        set
        {
            connection = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322514082);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Connection is not null)
        {
            visitor.Visit(Connection);
        }
        base.AcceptChildren(ref visitor);
    }
}
