using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// One table constraint: an optional name, a default or check expression, a foreign key, key
/// columns and a single column name, with its kind held in Type. Name, DefaultExpression and Type
/// are fixed at construction. The check expression, foreign key, key columns and column name have
/// public setters and can be replaced later, so code walking a constraint may see values assigned
/// after parsing.
/// </summary>
public sealed class TableConstraint : AstNode
{
	private TableConstraintType type;
	
	public TableConstraint(TextRange textRange) : base(textRange) { }
	
	[Child]
	public Identifier? Name { get; set => SetProperty(ref field, value); }
	
	[Child]
	public Expression? DefaultExpression { get; set => SetProperty(ref field, value); }
	
	[Child]
	public Expression? CheckExpression { get; set => SetProperty(ref field, value); }

	[Child]
	public ForeignKey? ForeignKey { get; set => SetProperty(ref field, value); }

	public TableConstraintType Type { get => type; set => type = value; } 
	
	[Child]
	public DescendableExpression[]? KeyColumns { get; set => SetProperty(ref field, value); }

	[Child]
	public Identifier? ColumnName { get; set => SetProperty(ref field, value); }

	public override string NodeName => "Table Constraint";
	
	/// <summary>
	/// ColumnName is visited before KeyColumns, and null entries in KeyColumns are skipped.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name is not null) visitor.Visit(Name);
		if (DefaultExpression is not null) visitor.Visit(DefaultExpression);
		if (CheckExpression is not null) visitor.Visit(CheckExpression);
		if (ForeignKey is not null) visitor.Visit(ForeignKey);
		if (ColumnName is not null) visitor.Visit(ColumnName);

		if (KeyColumns is not null)
		{
			foreach (var node in KeyColumns)
				if (node is not null)
					visitor.Visit(node);
		}
		
		base.AcceptChildren(ref visitor);
	}
}
