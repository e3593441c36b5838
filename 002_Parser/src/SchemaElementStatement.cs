/*
 * One statement nested in a CREATE SCHEMA (GenericNodes.cs Hints, AlterStatementParser3.CreateObjects.cs ParseSchemaElementStatement).
 */
using Parser.Base;

internal sealed class SchemaElementStatement : AstNode
{
    public SchemaElementStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(SchemaElementStatement);
}
