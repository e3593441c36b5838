/*
 * Row-number function node; it adds only its node name to what PartitioningFunction provides.
 */
namespace Parser.Omni.Ast;

public sealed class RowNumberFunction : PartitioningFunction
{
    public RowNumberFunction( TextRange textRange ) : base( textRange ) { }
    public override string NodeName => nameof( RowNumberFunction );
}
