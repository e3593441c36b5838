/*
 * An alias on a query item, given either as an identifier or as a string literal, with an optional
 * column list. Generate builds it from parser output, and AsIdentifier turns either form into an
 * identifier.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Alias(TextRange textRange): AstNode(textRange)
{
	[Child] public Identifier?	Identifier	{ get; init; }
	[Child] public Identifier[]	Columns		{ get; init; } = [];
	[Child] public StringLiteral? Literal	{ get; init; }

	public AliasType Type
	{
		// Any alias without an identifier counts as a string alias, so AsIdentifier then reads
		// Literal and expects it to be set.
		get
		{
			return Identifier == null ? AliasType.String : AliasType.Identifier;
		}
	}
	
	public override string ToString()
	{
		var name = Type == AliasType.Identifier ? Identifier!.Name : "";
		return "ALIAS NAME >>> " + name;
	}


	public static Alias? Generate(Identifier? identifier, StringLiteral? literal = null)
	{
		// Exactly one source may be given. Identifier only or literal only yields an alias
		// spanning that node's text range, neither yields null, and both throws.
		switch (identifier is not null, literal is not null)
		{
			case (true, false):
				return new Alias(identifier!.TextRange){ Identifier = identifier };
			case (false, true):
				return new Alias(literal!.TextRange){ Literal = literal };
			case (false, false):
				return null;
			default:
				throw new Exception("Can't Generate an Alias for Query Item because the information is malformed!");
		}
	}

	public Identifier AsIdentifier()
	{
		return Type switch
		{
			AliasType.Identifier => Identifier!,
			AliasType.String => new Identifier(TextRange.Empty){ Name = Literal!.LiteralValue() },
			_ => throw new InvalidOperationException()
		};
	}
	
	public override string NodeName => "ALIAS";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Identifier is not null)
			visitor.Visit(Identifier);
		if(Literal is not null)
			visitor.Visit(Literal);
		if (Columns is not null)
			foreach (var c in Columns)
				if (c is not null)
					visitor.Visit(c);
		base.AcceptChildren(ref visitor);
	}
}
