/*
 * Leaf node with no children and no stored values beyond its text range.
 */
namespace Parser.Omni.Ast;

public sealed class SecurableClass : AstNode
{
    public SecurableClass( TextRange range ) : base( range ) { }

    public override string NodeName => nameof( SecurableClass );
}
