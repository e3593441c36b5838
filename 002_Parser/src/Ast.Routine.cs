/*
 * Holds one Db2 routine characteristic clause as a type tag plus optional parts: a CCSID node, two
 * integer literals, a label and an expression. Nothing here ties the tag to which parts are
 * filled. Each part is linked to this node when assigned and visited only when non-null.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed class RoutineCharacteristicClause : AstNode
{
	private RoutineCharacteristicType _characteristicType;
	private CcsidNode _name;
	private IntegerLiteralNode2 _firstValue;
	private IntegerLiteralNode2 _secondValue;
	private QualifiedName2 _label;
	private Expression _expression;

	public RoutineCharacteristicClause(TextRange textRange) : base(textRange)
	{
	}

	internal RoutineCharacteristicType GetCharacteristicType() => _characteristicType;

	internal void SetCharacteristicType(RoutineCharacteristicType value) => _characteristicType = value;

	[Child]
	internal CcsidNode Name
	{
		get => _name;
		set
		{
			_name = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IntegerLiteralNode2 FirstValue
	{
		get => _firstValue;
		set
		{
			_firstValue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IntegerLiteralNode2 SecondValue
	{
		get => _secondValue;
		set
		{
			_secondValue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QualifiedName2 Label
	{
		get => _label;
		set
		{
			_label = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal Expression Expression
	{
		get => _expression;
		set
		{
			_expression = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322515013);

	/// <summary>
	/// Visits Name, FirstValue, SecondValue, Label and Expression in that order, then base
	/// children. The type tag itself is not visited.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name != null)
			visitor.Visit(Name);
		if (FirstValue != null)
			visitor.Visit(FirstValue);
		if (SecondValue != null)
			visitor.Visit(SecondValue);
		if (Label != null)
			visitor.Visit(Label);
		if (Expression != null)
			visitor.Visit(Expression);
		base.AcceptChildren(ref visitor);
	}
}
