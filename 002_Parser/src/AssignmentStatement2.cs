/*
 * The statement node of CREATE SEARCH PROPERTY LIST, as the T-SQL parsers' statement dispatch names it (written from
 * those callers; they read nothing from it but its range and kind).
 */
using Parser.Base;

internal sealed class AssignmentStatement2 : Parser.TSQL.Base.Ast.Statement
{
    public AssignmentStatement2(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AssignmentStatement2);
}
