/*
 * The securable class of a GRANT/DENY/REVOKE target (ClrDimmer.cs Securable); AstConverter.ToOmniSecurableClass maps it to Omni.Ast.SecurableClass from its range alone.
 */
using Parser.Base;

internal sealed class SecurableClassNode : AstNode
{
    public SecurableClassNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(SecurableClassNode);
}
