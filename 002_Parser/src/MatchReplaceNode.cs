/*
 * A syntax node with five optional children: a target, a source, a match value, a replacement and
 * a fallback. Setting any of them records this node as the child's parent. AcceptChildren visits
 * the non-null ones in that order, then the base class's children.
 */
using Parser.Base;
internal sealed class MatchReplaceNode : AstNode
{
	private PairNode6 _target;
	private IdentifierExpression _source;
	private IdentifierExpression _match;
	private IdentifierExpression _replacement;
	private IdentifierExpression _fallback;

	public MatchReplaceNode( TextRange sourceRange ) : base( sourceRange )
	{
	}

	[Child]
	internal PairNode6 Target
	{
		// Each setter stores the value and makes this node the parent of a non-null child; null
		// empties the slot and is skipped when visiting.
		get => _target; set
		{
			_target = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal IdentifierExpression Source
	{
		get => _source; set
		{
			_source = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal IdentifierExpression Match
	{
		get => _match; set
		{
			_match = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal IdentifierExpression Replacement
	{
		get => _replacement; set
		{
			_replacement = value;
			value?.SetParentNode( this );
		}
	}
	[Child]
	internal IdentifierExpression Fallback
	{
		get => _fallback; set
		{
			_fallback = value;
			value?.SetParentNode( this );
		}
	}

	public override string NodeName => "UpdateAssignment";

	public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
	{
		if ( Target != null )
			visitor.Visit( Target );
		if ( Source != null )
			visitor.Visit( Source );
		if ( Match != null )
			visitor.Visit( Match );
		if ( Replacement != null )
			visitor.Visit( Replacement );
		if ( Fallback != null )
			visitor.Visit( Fallback );

		base.AcceptChildren( ref visitor );
	}
}
