/*
 * T-SQL node for ALTER SYMMETRIC KEY (the key's name, then ADD or DROP of an encryption). The dispatch of the SQL Server and Sybase parsers
 * names it as the statement; the statement's range covers its text and no finer member is read.
 */
using Parser.Base;

internal sealed class AlterSymmetricKeyStatement : Parser.TSQL.Base.Ast.Statement
{
    public AlterSymmetricKeyStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AlterSymmetricKeyStatement);
}
