/*
 * Leaf expression node with no children, identified only by its node name.
 */
namespace Parser.Omni.Ast;

public sealed class RownumExpression : Expression
{
    public RownumExpression( TextRange textRange ) : base( textRange ) { }

    public override string NodeName => nameof( RownumExpression );
}
