/*
 * Represents a parsed create-function statement that also implements AlterableStatement. It stores
 * a function type and an enabled flag as plain values outside the tree, nine optional single
 * children whose setters make this statement their parent, and two lists of OptionFlagsNode and
 * FunctionOptionsNode entries. Both lists are created on first read and owned by this statement.
 * AcceptChildren visits every set single child in a fixed order, then the list entries, then the
 * base traversal.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class CreateFunctionStatement2 : Parser.TSQL.Base.Ast.Statement, AlterableStatement
{
    /// <summary>
    /// These are plain values, not nodes: AcceptChildren never visits them, so tree walkers must
    /// read them through the accessor methods.
    /// </summary>
    private FunctionType _functionType;
    private bool _enabledFlag;
    private OwnedList<OptionFlagsNode> _parameters;
    private OwnedList<FunctionOptionsNode> _returnColumns;
    private FullyQualifiedNameNode _returnType;
    private DataTypeReference _returnDataType;
    private StatementBlock3 _bodyOptions;
    private SelectStatement _scope2;
    private SimpleName _name;
    private SimpleName _schema;
    private SimpleName _options;
    private StatementAndBlockNode _body;
    private SimpleName _owner;

    public CreateFunctionStatement2(TextRange textRange) : base(textRange) { }

    internal FunctionType GetFunctionType() => _functionType;

    internal void SetFunctionType(FunctionType value) => _functionType = value;

    public bool GetEnabledFlag() => _enabledFlag;

    public void SetEnabledFlag(bool value) => _enabledFlag = value;

    /// <summary>
    /// The setters do not check one another, so any mix of the return, body, select and name nodes
    /// can be set at once. All the non-null ones are visited.
    /// </summary>
    [Child]
    internal FullyQualifiedNameNode ReturnType
    {
        get => _returnType;
        set
        {
            _returnType = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DataTypeReference ReturnDataType
    {
        get => _returnDataType;
        set
        {
            _returnDataType = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StatementBlock3 BodyOptions
    {
        get => _bodyOptions;
        set
        {
            _bodyOptions = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SelectStatement Scope2
    {
        get => _scope2;
        set
        {
            _scope2 = value;
            value?.SetParentNode(this);
        }
    }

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
    internal SimpleName Schema
    {
        get => _schema;
        set
        {
            _schema = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Options
    {
        get => _options;
        set
        {
            _options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StatementAndBlockNode Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Owner
    {
        get => _owner;
        set
        {
            _owner = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Created lazily with this statement as owner, so the getter never returns null. Entries added
    /// here are visited only after all the single children.
    /// </summary>
    [Child]
    internal OwnedList<OptionFlagsNode> Parameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _parameters ??= new OwnedList<OptionFlagsNode>(this);
    }

    [Child]
    internal OwnedList<FunctionOptionsNode> ReturnColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _returnColumns ??= new OwnedList<FunctionOptionsNode>(this);
    }

    public override string NodeName => StringResolver.GetString(-322533233);

    /// <summary>
    /// The visit order is fixed: ReturnType, ReturnDataType, BodyOptions, Scope2, Name, Schema,
    /// Options, Body and Owner, then Parameters and ReturnColumns in list order, and finally the
    /// base traversal. Null children and null list entries are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ReturnType != null)
        {
            visitor.Visit(ReturnType);
        }
        if (ReturnDataType != null)
        {
            visitor.Visit(ReturnDataType);
        }
        if (BodyOptions != null)
        {
            visitor.Visit(BodyOptions);
        }
        if (Scope2 != null)
        {
            visitor.Visit(Scope2);
        }
        if (Name != null)
        {
            visitor.Visit(Name);
        }
        if (Schema != null)
        {
            visitor.Visit(Schema);
        }
        if (Options != null)
        {
            visitor.Visit(Options);
        }
        if (Body != null)
        {
            visitor.Visit(Body);
        }
        if (Owner != null)
        {
            visitor.Visit(Owner);
        }
        if (Parameters != null)
        {
            foreach (OptionFlagsNode parameter in Parameters)
            {
                if (parameter != null)
                {
                    visitor.Visit(parameter);
                }
            }
        }
        if (ReturnColumns != null)
        {
            foreach (FunctionOptionsNode column in ReturnColumns)
            {
                if (column != null)
                {
                    visitor.Visit(column);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
