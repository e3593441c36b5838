/*
 * The data-change table reference of a Db2 FROM clause (FINAL/NEW/OLD TABLE around an INSERT, UPDATE, DELETE or MERGE), stored in the table reference's Hints (Db2SemanticParser.Clauses.cs): the
 * data-change statement in Statement.
 */
using Parser.Base;

internal sealed class StatementWithContextNode : AstNode
{
    private Parser.Db2.Ast.Statement _statement;

    public StatementWithContextNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal Parser.Db2.Ast.Statement Statement
    {
        get => _statement;
        set { _statement = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(StatementWithContextNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Statement != null)
            visitor.Visit(Statement);
        base.AcceptChildren(ref visitor);
    }
}
