/*
 * A procedure-creation statement. It holds a name, an ordered parameter list, characteristic
 * clauses, an optional body statement and a replace flag. ToOmniCreateProcedure builds the
 * dialect-neutral procedure from the name, the parameters and the body.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Omni.Ast;

internal sealed class CreateProcedureStatement2 : Parser.Db2.Ast.Statement
{
	/// <summary>
	/// True for REPLACE.
	/// </summary>
	private bool isOrReplace;

	/// <summary>
	/// Parameters.
	/// </summary>
	private OwnedList<ArgumentDefinition> parameters;

	private OwnedList<RoutineCharacteristicClause> clauses;

	private QualifiedName2 procedureName;

	private Parser.Db2.Ast.Statement body;

	public CreateProcedureStatement2(TextRange range) : base(range)
	{

	}

	/// <summary>
	/// ProcedureName must be set, because it is converted without a null check. Parameters keep
	/// their order, and with none the array is empty. The body becomes a one-element array only
	/// when it exists and converts to an Omni statement; a null body or any other result gives an
	/// empty array.
	/// </summary>
	internal CreateProcedure ToOmniCreateProcedure()
	{
		return new CreateProcedure(TextRange)
		{
			Name = ProcedureName.ToOmniFullName(),
			Parameters = Parameters.Select(a => a.ToOmniParameterDeclaration()).ToArray(),
			BodyStatements = (Body?.AsOmniStatement() is Parser.Omni.Ast.Statement s)
				? new[] { s }
				: Array.Empty<Parser.Omni.Ast.Statement>(),
		};
	}

	internal bool GetIsOrReplace()
	{
		return isOrReplace;
	}

	internal void SetIsOrReplace(bool value)
	{
		isOrReplace = value;
	}

	[Parser.Base.Child]
	internal QualifiedName2 ProcedureName
	{
		get => procedureName;
		set
		{
			procedureName = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal Parser.Db2.Ast.Statement Body
	{
		get => body;
		set
		{
			body = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal OwnedList<ArgumentDefinition> Parameters => parameters ??= new OwnedList<ArgumentDefinition>(this);
	[Parser.Base.Child]
	internal OwnedList<RoutineCharacteristicClause> Clauses => clauses ??= new OwnedList<RoutineCharacteristicClause>(this);

	public override string NodeName => StringResolver.GetString(-322514649);

	/// <summary>
	/// The name and body are visited before the parameters and clauses, which is not the order the
	/// fields are declared in.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (ProcedureName != null)
			visitor.Visit(ProcedureName);

		if (Body != null)
			visitor.Visit(Body);

		if (Parameters != null)
			foreach (var child in Parameters)
				if (child != null)
					visitor.Visit(child);

		if (Clauses != null)
			foreach (var child in Clauses)
				if (child != null)
					visitor.Visit(child);

		base.AcceptChildren(ref visitor);
	}
}
