/*
 * A statement node that returns a stored IIdentifier through GetIdentifier.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;

internal class IdentifiedStatement : Statement
{
    private readonly IIdentifier _tableName;

    public IdentifiedStatement(TextRange range) : base(range) { }

    internal IIdentifier GetIdentifier() => _tableName;
}
