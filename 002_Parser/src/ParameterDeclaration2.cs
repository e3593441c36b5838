/*
 * Describes a Teradata parameter declaration made of a declaration type flag, an identifier and a
 * data type node. The visitor sees Identifier first, then TypeReference, then the base children;
 * the declaration type is plain state and is not visited.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ParameterDeclaration2 : AstNode
{
	private Parser.Teradata.ParameterDeclarationType parameterType;

	private IdentifierNode identifier;

	private DataTypeNode2 typeReference;

	public ParameterDeclaration2(TextRange textRange)
		: base(textRange)
	{
	}

	internal Parser.Teradata.ParameterDeclarationType GetParameterType()
	=> parameterType;

	internal void SetParameterType(Parser.Teradata.ParameterDeclarationType value)
	=> parameterType = value;

	[Child]
	internal IdentifierNode Identifier
	{
		get => identifier;
		set
		{
			// Each setter makes this node the parent of the assigned child; null just clears it.
			identifier = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DataTypeNode2 TypeReference
	{
		get => typeReference;
		set
		{
			typeReference = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322619590);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Identifier != null)
		{
			visitor.Visit(Identifier);
		}
		if (TypeReference != null)
		{
			visitor.Visit(TypeReference);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
