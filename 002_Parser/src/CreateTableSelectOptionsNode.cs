/*
 * The options of a Db2 CREATE TABLE ... AS (fullselect) (the WITH DATA / WITH NO DATA part).
 */
using Parser.Base;
using Parser.Db2;

internal sealed class CreateTableSelectOptionsNode : AstNode
{
    public CreateTableSelectOptionsNode(TextRange range) : base(range)
    {
    }

    public override string NodeName => nameof(CreateTableSelectOptionsNode);
}
