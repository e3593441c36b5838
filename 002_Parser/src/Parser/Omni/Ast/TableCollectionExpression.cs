/*
 * Expression node for a table collection that holds an optional subquery and an optional
 * expression, visited in that order when present.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class TableCollectionExpression : Expression
{
	private readonly bool? joinPlus;
	
	public TableCollectionExpression(TextRange textRange) : base(textRange) { }
	
	[Child]
	public Subquery? Subquery { get; init => SetProperty(ref field, value); }
	
	[Child]
	public Expression? Expression { get; init => SetProperty(ref field, value); }

	/// <summary>
	/// Nullable, so it has three states: it stays null when the initializer never sets it, which is
	/// distinct from an explicit false.
	/// </summary>
	public bool? JoinPlus 
	{ 
		get => joinPlus; 
		init => joinPlus = value; 
	}
	
	public override string NodeName => "Table Collection Expression";
	
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Subquery is not null) visitor.Visit(Subquery);
		if (Expression is not null) visitor.Visit(Expression); 
		
		base.AcceptChildren(ref visitor);
	}
}
