/*
 * Represents a SHOW statement. What selects which kind of information is requested, and the many
 * optional children hold whichever names, filters and limits that kind uses, with the rest left
 * null. Full, CurrentUser, EngineStatus and ProfileType are plain values that are not visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Show(TextRange textRange): Statement(textRange)
{
    [Child] public Expression? LogName { get; init { field = value; SetParent(value); } }

    [Child] public Expression? BufferPosition { get; init { field = value; SetParent(value); } }

    [Child] public LimitClause? Limit { get; init { field = value; SetParent(value); } }

    [Child] public Expression? Like { get; init { field = value; SetParent(value); } }

    [Child] public WhereClause? Where { get; init { field = value; SetParent(value); } }

    [Child] public FullName? TableName { get; init { field = value; SetParent(value); } }

    [Child] public Identifier? DatabaseName { get; init { field = value; SetParent(value); } }

    [Child] public FullName? ObjectName { get; init { field = value; SetParent(value); } }

    [Child] public Identifier? EngineName { get; init { field = value; SetParent(value); } }

    [Child] public Identifier? FunctionName { get; init { field = value; SetParent(value); } }

    [Child] public Identifier? ProcedureName { get; init { field = value; SetParent(value); } }

    [Child] public UserAtHost? UserHost { get; init { field = value; SetParent(value); } }

    [Child] public Expression? CountErrors { get; init { field = value; SetParent(value); } }

    /// <summary>
    /// Nothing in this class ties What to the children that are set. Consumers must check each
    /// child for null rather than infer its presence from What.
    /// </summary>
    public ShowWhat What { get; init; }

    public ProfileType ProfileType { get; init; }

    public bool EngineStatus { get; init; }

    public bool Full { get; init; }

    public bool CurrentUser { get; init; }

    public override string NodeName => nameof(Show);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LogName != null)
            visitor.Visit(LogName);

        if (BufferPosition != null)
            visitor.Visit(BufferPosition);

        if (Limit != null)
            visitor.Visit(Limit);

        if (Like != null)
            visitor.Visit(Like);

        if (Where != null)
            visitor.Visit(Where);

        if (TableName != null)
            visitor.Visit(TableName);

        if (DatabaseName != null)
            visitor.Visit(DatabaseName);

        if (ObjectName != null)
            visitor.Visit(ObjectName);

        if (EngineName != null)
            visitor.Visit(EngineName);

        if (FunctionName != null)
            visitor.Visit(FunctionName);

        if (ProcedureName != null)
            visitor.Visit(ProcedureName);

        if (UserHost != null)
            visitor.Visit(UserHost);

        if (CountErrors != null)
            visitor.Visit(CountErrors);

        base.AcceptChildren(ref visitor);
    }

}
