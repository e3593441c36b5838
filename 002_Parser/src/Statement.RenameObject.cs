/*
 * Holds a Db2 RENAME statement as an object-kind tag, the old qualified name and the new simple
 * name, and converts it to an Omni RenameTable.
 */
using Parser.Base;
using Parser.Db2;
using Omni = Parser.Omni;

internal sealed class RenameStatement : Parser.Db2.Ast.Statement
{
	private RenameObjectKind _objectKind;
	private QualifiedName2 _oldName;
	private IdentifierExpression _newName;

	public RenameStatement(TextRange textRange) : base(textRange)
	{
	}

	/// <summary>
	/// Requires both OldName and NewName to be set. The result always has exactly one item. The old
	/// name is converted whole, while the new name becomes a FullName with only Obj set, so RENAME
	/// s.t TO u yields old name s.t and new name u. The object kind is not consulted, so every kind
	/// produces a RenameTable.
	/// </summary>
	internal Omni.Ast.RenameTable BuildRenameTable()
	{
		return new(TextRange)
		{
			Items =
			[
				new Omni.Ast.RenameTableItem(TextRange)
				{
					OldName = OldName.ToOmniFullName(),
					NewName = new Omni.Ast.FullName(NewName.TextRange) { Obj = NewName.ToOmniIdentifier() }
				}
			]
		};
	}

	internal RenameObjectKind GetObjectKind() => _objectKind;

	internal void SetObjectKind(RenameObjectKind value) => _objectKind = value;

	[Child]
	internal QualifiedName2 OldName
	{
		get => _oldName;
		set
		{
			_oldName = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierExpression NewName
	{
		get => _newName;
		set
		{
			_newName = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322515966);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (OldName != null)
			visitor.Visit(OldName);
		if (NewName != null)
			visitor.Visit(NewName);
		base.AcceptChildren(ref visitor);
	}
}
