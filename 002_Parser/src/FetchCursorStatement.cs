/*
 * DB2 statement node for a cursor fetch, holding a cursor name and an owned list of INTO targets.
 * BuildFetchCursor converts it into the Omni FetchCursor node. A visit goes to the cursor, then
 * each target, then the base children.
 */
using System.Linq;
using Parser.Base;
using FetchCursor = Parser.Omni.Ast.FetchCursor;
using Statement = Parser.Db2.Ast.Statement;

internal sealed class FetchCursorStatement : Statement
{
	private OwnedList<QualifiedName2>? _intoVariables;
	private QualifiedName2? _cursor;

	public FetchCursorStatement(TextRange text) : base(text)
	{
	}

	/// <summary>
	/// Cursor must be set before this call. Targets are converted in list order, and with no
	/// targets the result gets an empty array.
	/// </summary>
	internal FetchCursor BuildFetchCursor() => new FetchCursor(TextRange)
	{
		Cursor = Cursor!.Object.ToOmniIdentifier(),
		IntoVariables = IntoVariables.Select<QualifiedName2, Parser.Omni.Ast.Expression>(a => a.AsOmniExpression()).ToArray()
	};

	[Child]
	internal QualifiedName2? Cursor
	{
		get => _cursor;
		set
		{
			_cursor = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<QualifiedName2> IntoVariables => _intoVariables ??= new OwnedList<QualifiedName2>(this);

	public override string NodeName => StringResolver.GetString(-322513744);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Cursor is not null) visitor.Visit(Cursor);
		if (_intoVariables is not null)
			foreach (var item in _intoVariables)
				if (item is not null)
					visitor.Visit(item);
		base.AcceptChildren(ref visitor);
	}
}
