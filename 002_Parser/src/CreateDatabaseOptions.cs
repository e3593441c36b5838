/*
 * One option of a CREATE DATABASE statement (AThydra1StatementImpl.Hints, AlterStatementParser.CreateObjects.cs ParseDatabaseOption).
 */
using Parser.Base;

internal sealed class CreateDatabaseOptions : AstNode
{
    public CreateDatabaseOptions(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(CreateDatabaseOptions);
}
