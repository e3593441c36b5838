/*
 * One WHEN clause of the statement node in StatementNodes.cs (its WhenClauses).
 */
using Parser.Base;

internal sealed class SymmetricKeyStatement : AstNode
{
    public SymmetricKeyStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(SymmetricKeyStatement);
}
