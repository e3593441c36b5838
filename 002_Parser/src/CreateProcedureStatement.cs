/*
 * Models a CREATE PROCEDURE statement as a tree node whose single children sit in fields that are
 * only set through property setters, and each setter makes this node the child's parent. The two
 * child lists are created on first read and owned by this node. The encryption and
 * native-compilation flags are plain fields with getter and setter methods, not children, so
 * visitors never reach them. AcceptChildren walks the children in a fixed order and ends with the
 * base class's children.
 */
using System.Runtime.CompilerServices;
using Meta;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;

// <summary>
// Represents a CREATE PROCEDURE statement
// </summary>
// <remarks>
// Ast node for persistent unit: name, params, options, with/replication/execute clauses, body (statements).
// </remarks>
internal sealed class CreateProcedureStatement : Statement, ICreateProcedure, IObjectDeclaration, IStatement, AlterableStatement, IMarkable
{
    /// <summary>
    /// Plain state read through GetIsEncrypted; it defaults to false until SetIsEncrypted runs.
    /// </summary>
    private bool __isEncrypted;

    private bool __isNativelyCompiled;

    /// <summary>
    /// Stays null until the ProcedureParameters getter first runs.
    /// </summary>
    private OwnedList<OptionFlagsNode> __procedureParameters;

    private OwnedList<Statement> __statements;

    private FullyQualifiedNameNode __procedureName;

    private NumericLiteral __parameters;

    private OptionListNode2 __options;

    private SimpleName __withClause;

    private SimpleName __replicationClause;

    private SimpleName __executeClause;

    #region Replace

    [Child]
    internal FullyQualifiedNameNode ProcedureName
    {
        get { return __procedureName; }
        set
        {
            __procedureName = value;
            // Assigning null clears the slot and skips reparenting, so the node held before keeps
            // whatever parent it had.
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral Parameters
    {
        get { return __parameters; }
        set
        {
            __parameters = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OptionListNode2 Options
    {
        get { return __options; }
        set
        {
            __options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName WithClause
    {
        get { return __withClause; }
        set
        {
            __withClause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName ReplicationClause
    {
        get { return __replicationClause; }
        set
        {
            __replicationClause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName ExecuteClause
    {
        get { return __executeClause; }
        set
        {
            __executeClause = value;
            value?.SetParentNode(this);
        }
    }

    #endregion

    #region OwnedList

    [Child]
    internal OwnedList<OptionFlagsNode> ProcedureParameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            // The ??= creates the list on first access with this node as owner, so callers never
            // receive null, and a plain read allocates an empty list.
            return __procedureParameters ??= new OwnedList<OptionFlagsNode>(this);
        }
    }

    [Child]
    public OwnedList<Statement> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return __statements ??= new OwnedList<Statement>(this); }
    }

    #endregion

    public CreateProcedureStatement(TextRange range) : base(range) { }

    public bool GetIsEncrypted()
    {
        return __isEncrypted;
    }

    public void SetIsEncrypted(bool value)
    {
        __isEncrypted = value;
    }

    internal bool GetIsNativelyCompiled()
    {
        return __isNativelyCompiled;
    }

    internal void SetIsNativelyCompiled(bool value)
    {
        __isNativelyCompiled = value;
    }

    #region IObjectDeclaration 接口实现

    /// <summary>
    /// Returns the current ProcedureName, so it is null until that setter has run.
    /// </summary>
    public IFullName DeclaredName => ProcedureName;

    public MetadataObjectType ObjectType => MetadataObjectType.Procedure;

    #endregion

    public override string NodeName => "CreateProcedureStatement";

    /// <summary>
    /// Visits the single children first, then the parameters, then the body statements; it skips
    /// null slots and null list items.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ProcedureName != null)
            visitor.Visit(ProcedureName);

        if (Parameters != null)
            visitor.Visit(Parameters);

        if (Options != null)
            visitor.Visit(Options);

        if (WithClause != null)
            visitor.Visit(WithClause);

        if (ReplicationClause != null)
            visitor.Visit(ReplicationClause);

        if (ExecuteClause != null)
            visitor.Visit(ExecuteClause);

        // Reading ProcedureParameters here allocates the list if it was never touched, so walking
        // a node can leave empty lists behind.
        if (ProcedureParameters != null)
            foreach (var item in ProcedureParameters)
                if (item != null)
                    visitor.Visit(item);

        if (Statements != null)
            foreach (var item in Statements)
                if (item != null)
                    visitor.Visit(item);

        // The base class's children are visited last, after all of this node's own children.
        base.AcceptChildren(ref visitor);
    }
}
