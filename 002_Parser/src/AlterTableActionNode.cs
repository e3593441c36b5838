/*
 * Holds one action of an ALTER TABLE statement as a node. It carries scalar settings (a verb, an
 * action kind, constraint and group kinds, a WITH action and a set of boolean flags), single child
 * nodes, and lists of child nodes. Scalars are plain get/set pairs filled by the caller. They
 * carry no parent link and are never visited. Every child setter makes this node the parent of the
 * value it gets, and each list is built on first read with this node as its owner. AcceptChildren
 * walks the single children first, then each list in declaration order, and then calls the base
 * class.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class AlterTableActionNode : AstNode
{
	/// <summary>
	/// Only the members marked Child below take part in traversal; this verb and the settings that
	/// follow do not.
	/// </summary>
	private AlterTableActionVerb actionVerb;

	/// <summary>
	/// Flags B to J and O to Q are independent and stay false until their setter is called.
	/// </summary>
	private bool optionB;

	private bool optionC;

	private bool optionD;

	private bool optionE;

	private bool optionF;

	private bool optionG;

	private bool optionH;

	private bool optionI;

	private bool optionJ;

	/// <summary>
	/// An unset enum field holds its zero value, so a node built only from a range reports
	/// whichever member each enum maps to zero.
	/// </summary>
	private WithAction withAction;

	private ConstraintKind constraintKind;

	private AlterTableActionKind actionKind;

	private AddGroupKind addGroupKind;

	private bool optionO;

	private bool optionP;

	private bool optionQ;

	/// <summary>
	/// Each list stays null until its property is first read.
	/// </summary>
	private OwnedList<PredicateClause> columns;

	private OwnedList<ColumnReference2> constraints;

	private OwnedList<ColumnDefinition3> indexes;

	private OwnedList<IdentifierNode> values;

	private OwnedList<Parser.Teradata.Ast.Expression> expressions;

	/// <summary>
	/// Optional single children; any of them may stay null and is then skipped during a visit.
	/// </summary>
	private IdentifierNode target;

	private Parser.Teradata.Ast.Expression valueExpression;

	private IdentifierNode source;

	private IdentifierNode alternate;

	private TableOption constraint;

	private QualifiedNameExpression targetName;

	private IdentifierNode comment;

	private OptionsNode2 options;

	public AlterTableActionNode(TextRange range) : base(range)
	{
	}

	internal AlterTableActionVerb GetActionVerb()
	{
		return actionVerb;
	}

	internal void SetActionVerb(AlterTableActionVerb value)
	{
		actionVerb = value;
	}

	internal bool GetOptionB()
	{
		return optionB;
	}

	internal void SetOptionB(bool value)
	{
		optionB = value;
	}

	internal bool GetOptionC()
	{
		return optionC;
	}

	internal void SetOptionC(bool value)
	{
		optionC = value;
	}

	internal bool GetOptionD()
	{
		return optionD;
	}

	internal void SetOptionD(bool value)
	{
		optionD = value;
	}

	internal bool GetOptionE()
	{
		return optionE;
	}

	internal void SetOptionE(bool value)
	{
		optionE = value;
	}

	internal bool GetOptionF()
	{
		return optionF;
	}

	internal void SetOptionF(bool value)
	{
		optionF = value;
	}

	internal bool GetOptionG()
	{
		return optionG;
	}

	internal void SetOptionG(bool value)
	{
		optionG = value;
	}

	internal bool GetOptionH()
	{
		return optionH;
	}

	internal void SetOptionH(bool value)
	{
		optionH = value;
	}

	internal bool GetOptionI()
	{
		return optionI;
	}

	internal void SetOptionI(bool value)
	{
		optionI = value;
	}

	internal bool GetOptionJ()
	{
		return optionJ;
	}

	internal void SetOptionJ(bool value)
	{
		optionJ = value;
	}

	internal WithAction GetWithAction()
	{
		return withAction;
	}

	internal void SetWithAction(WithAction value)
	{
		withAction = value;
	}

	internal ConstraintKind GetConstraintKind()
	{
		return constraintKind;
	}

	internal void SetConstraintKind(ConstraintKind value)
	{
		constraintKind = value;
	}

	internal AlterTableActionKind GetActionKind()
	{
		return actionKind;
	}

	internal void SetActionKind(AlterTableActionKind value)
	{
		actionKind = value;
	}

	internal AddGroupKind GetAddGroupKind()
	{
		return addGroupKind;
	}

	internal void SetAddGroupKind(AddGroupKind value)
	{
		addGroupKind = value;
	}

	internal bool GetOptionO()
	{
		return optionO;
	}

	internal void SetOptionO(bool value)
	{
		optionO = value;
	}

	internal bool GetOptionP()
	{
		return optionP;
	}

	internal void SetOptionP(bool value)
	{
		optionP = value;
	}

	internal bool GetOptionQ()
	{
		return optionQ;
	}

	internal void SetOptionQ(bool value)
	{
		optionQ = value;
	}

	[Parser.Base.Child]
	internal IdentifierNode Target
	{
		get => target;
		// Assigning null clears the slot and leaves the old child's parent link as it was; a
		// non-null value is re-parented to this node.
		set
		{
			target = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal Parser.Teradata.Ast.Expression Value
	{
		get => valueExpression;
		set
		{
			valueExpression = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal IdentifierNode Source
	{
		get => source;
		set
		{
			source = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal IdentifierNode Alternate
	{
		get => alternate;
		set
		{
			alternate = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal TableOption Constraint
	{
		get => constraint;
		set
		{
			constraint = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal QualifiedNameExpression TargetName
	{
		get => targetName;
		set
		{
			targetName = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal IdentifierNode Comment
	{
		get => comment;
		set
		{
			comment = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal OptionsNode2 Options
	{
		get => options;
		set
		{
			options = value;
			value?.SetParentNode(this);
		}
	}
	/// <summary>
	/// Reading the property builds the list on demand with this node as owner, so callers can add
	/// items without a null check.
	/// </summary>
	[Parser.Base.Child]
	internal OwnedList<PredicateClause> Columns => columns ??= new OwnedList<PredicateClause>(this);
	[Parser.Base.Child]
	internal OwnedList<ColumnReference2> Constraints => constraints ??= new OwnedList<ColumnReference2>(this);
	[Parser.Base.Child]
	internal OwnedList<ColumnDefinition3> Indexes => indexes ??= new OwnedList<ColumnDefinition3>(this);
	[Parser.Base.Child]
	internal OwnedList<IdentifierNode> Values => values ??= new OwnedList<IdentifierNode>(this);
	[Parser.Base.Child]
	internal OwnedList<Parser.Teradata.Ast.Expression> Expressions => expressions ??= new OwnedList<Parser.Teradata.Ast.Expression>(this);

	public override string NodeName => StringResolver.GetString(-322621079);

	/// <summary>
	/// Each list property creates its list when read, so after a visit all five lists exist, even
	/// on an action that never used them.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Target != null)
			visitor.Visit(Target);

		if (Value != null)
			visitor.Visit(Value);

		if (Source != null)
			visitor.Visit(Source);

		if (Alternate != null)
			visitor.Visit(Alternate);

		if (Constraint != null)
			visitor.Visit(Constraint);

		if (TargetName != null)
			visitor.Visit(TargetName);

		if (Comment != null)
			visitor.Visit(Comment);

		if (Options != null)
			visitor.Visit(Options);

		// Null entries inside a list are skipped, so a list may hold empty slots without breaking
		// traversal.
		if (Columns != null)
			foreach (var child in Columns)
				if (child != null)
					visitor.Visit(child);

		if (Constraints != null)
			foreach (var child in Constraints)
				if (child != null)
					visitor.Visit(child);

		if (Indexes != null)
			foreach (var child in Indexes)
				if (child != null)
					visitor.Visit(child);

		if (Values != null)
			foreach (var child in Values)
				if (child != null)
					visitor.Visit(child);

		if (Expressions != null)
			foreach (var child in Expressions)
				if (child != null)
					visitor.Visit(child);

		// The base call comes last, so whatever the base class visits is reached after every child
		// declared here.
		base.AcceptChildren(ref visitor);
	}
}
