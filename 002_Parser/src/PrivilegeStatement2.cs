/*
 * The option of the privilege node in SqlDom.cs (its Option child).
 */
using Parser.Base;

internal sealed class PrivilegeStatement2 : AstNode
{
    public PrivilegeStatement2(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(PrivilegeStatement2);
}
