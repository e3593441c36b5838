/*
 * Holds an ordered list of statements with an optional prefix expression.
 */
using Parser.Base;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class StatementBlock5 : AstNode
{
    /// <summary>
    /// The statement list is made here, owned by this block, and the field is readonly.
    /// GetStatements therefore always returns the same non-null list, and callers add statements to
    /// it directly.
    /// </summary>
    internal StatementBlock5(TextRange TextRange) : base(TextRange)
    {
        statements = new OwnedList<Parser.TSQL.Base.Ast.Statement>(this);
    }

    private readonly OwnedList<Parser.TSQL.Base.Ast.Statement> statements;

    internal OwnedList<Parser.TSQL.Base.Ast.Statement> GetStatements()
    {
        return statements;
    }

    private SqlExpression prefix;

    [Child]
    internal SqlExpression Prefix { get => prefix; set { prefix = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322514299);

    /// <summary>
    /// The prefix is visited before the statements, which are visited in list order with null
    /// entries skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Prefix is not null) visitor.Visit(Prefix);
        if (GetStatements() is not null)
        {
            foreach (var item in GetStatements())
            {
                if (item is not null) visitor.Visit(item);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
