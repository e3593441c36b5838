/*
 * T-SQL node for ALTER SEARCH PROPERTY LIST (the list's name, then ADD or DROP of one property). The dispatch of the SQL Server and Sybase parsers
 * names it as the statement; the statement's range covers its text and no finer member is read.
 */
using Parser.Base;

internal sealed class AlterSearchPropertyListStatement : Parser.TSQL.Base.Ast.Statement
{
    public AlterSearchPropertyListStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AlterSearchPropertyListStatement);
}
