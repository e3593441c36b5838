/*
 * T-SQL node for ALTER CERTIFICATE (the certificate's name, then its private key, REMOVE PRIVATE KEY or ACTIVE FOR BEGIN_DIALOG options). The dispatch of the SQL Server and Sybase parsers
 * names it as the statement; the statement's range covers its text and no finer member is read.
 */
using Parser.Base;

internal sealed class AlterCertificateStatement : Parser.TSQL.Base.Ast.Statement
{
    public AlterCertificateStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AlterCertificateStatement);
}
