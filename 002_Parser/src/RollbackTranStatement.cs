/*
 * Represents a DB2 rollback statement with an optional savepoint name and a separate flag. It
 * converts itself into the dialect-neutral rollback node, carrying the savepoint across as a
 * neutral identifier.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;

internal sealed class RollbackTranStatement : Parser.Db2.Ast.Statement
{
    public RollbackTranStatement(TextRange location) : base(location) {}

    [Child]
    internal IdentifierExpression? Savepoint
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    private bool SavepointFlag;

    /// <summary>
    /// Builds a neutral rollback over the same source range. When no savepoint was parsed, the
    /// neutral node's savepoint stays null.
    /// </summary>
    internal RollbackTran CreateOmniRollback() => new(TextRange) { Savepoint = Savepoint?.ToOmniIdentifier() };

    internal bool GetSavepointFlag() => SavepointFlag;
    internal void SetSavepointFlag(bool val) => SavepointFlag = val;

    public override string NodeName => StringResolver.GetString(-322515862);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Savepoint != null) visitor.Visit(Savepoint);
        base.AcceptChildren(ref visitor);
    }
}
