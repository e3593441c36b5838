/*
 * Models a broad Teradata ALTER-style statement as one node that carries every option any variant
 * might need. It holds two statement kinds, three object kinds, a lock level, a comment mode, an
 * on/off setting and many boolean flags, all as plain values behind Get/Set pairs. This node
 * enforces no combination rules, so which fields matter depends on the code that reads them.
 * Children sit in twelve single properties and five owned lists, each linking the child back to
 * this node. AcceptChildren walks them in a fixed order before the base statement. A small node
 * for an optional clause, with an enabled flag and one qualified name, closes the file.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using TExpression = Parser.Teradata.Ast.Expression;
using TStatement = Parser.Teradata.Ast.Statement;

/// <summary>
/// Constructed with only a range. Every flag starts false, every kind starts at its enum default,
/// and every child starts null until set.
/// </summary>
internal sealed class AlterObjectStatement : TStatement
{
	/// <summary>
	/// Two separate kind values are held here, and neither one constrains the other.
	/// </summary>
	private OtherStatementKind _otherKind;
	private RenameObjectKind _renameKind;
	/// <summary>
	/// Each boolean is an independent switch with no link to any other field.
	/// </summary>
	private bool _isCascade;
	private ObjectKind _objectKind;
	private CommentIsAs _commentAs;
	private bool _isWithCheck;
	private bool _isNoWait;
	/// <summary>
	/// The target, object and secondary kinds share the ObjectKind type but are stored and read
	/// independently.
	/// </summary>
	private ObjectKind _targetKind;
	private bool _isOnline;
	private LockLevel _lockMode;
	private bool _isNoLock;
	private bool _isIfExists;
	private bool _isRestrict;
	private bool _isDeferred;
	private bool _isForce;
	private bool _isEnabledFlag;
	private bool _isDisabledFlag;
	private OnOff _onOffSetting;
	private bool _isStatistics;
	private bool _isIndexed;
	private ObjectKind _secondaryKind;
	private bool _isPartitioned;
	private bool _isWithNoCheck;
	private bool _isAll;
	private bool _isSchemaBound;
	private bool _isReplicated;
	/// <summary>
	/// List fields stay null until they are first read through their properties.
	/// </summary>
	private OwnedList<QualifiedNameExpression> _names;
	private OwnedList<DataTypeNode2> _options;
	private OwnedList<PrivilegeStatement> _columnNames;
	private OwnedList<TExpression> _expressions;
	private OwnedList<QuantifiedSourceNode> _parameters;
	private QualifiedNameExpression _target;
	private QualifiedNameExpression _source;
	private TExpression _condition;
	private TExpression _value;
	/// <summary>
	/// Body holds a whole nested statement. Setting it makes this node the parent of that statement
	/// subtree.
	/// </summary>
	private TStatement _body;
	private LimitClause2 _definition;
	private IdentifierNode _reference;
	private QualifiedNameExpression _newName;
	private IdentifierNode _oldReference;
	private IdentifierNode _partner;
	private IdentifierNode _secondary;
	private IdentifierNode _tertiary;

	public AlterObjectStatement(TextRange range) : base(range) { }

	/// <summary>
	/// The Get/Set pairs below are plain field reads and writes. They do no validation and never
	/// touch the children.
	/// </summary>
	internal OtherStatementKind GetOtherKind()
	{
		return _otherKind;
	}

	internal void SetOtherKind(OtherStatementKind value)
	{
		_otherKind = value;
	}

	internal RenameObjectKind GetRenameKind()
	{
		return _renameKind;
	}

	internal void SetRenameKind(RenameObjectKind value)
	{
		_renameKind = value;
	}

	internal bool GetIsCascade()
	{
		return _isCascade;
	}

	internal void SetIsCascade(bool value)
	{
		_isCascade = value;
	}

	internal ObjectKind GetObjectKind()
	{
		return _objectKind;
	}

	internal void SetObjectKind(ObjectKind value)
	{
		_objectKind = value;
	}

	internal CommentIsAs GetCommentAs()
	{
		return _commentAs;
	}

	internal void SetCommentAs(CommentIsAs value)
	{
		_commentAs = value;
	}

	internal bool GetIsWithCheck()
	{
		return _isWithCheck;
	}

	internal void SetIsWithCheck(bool value)
	{
		_isWithCheck = value;
	}

	internal bool GetIsNoWait()
	{
		return _isNoWait;
	}

	internal void SetIsNoWait(bool value)
	{
		_isNoWait = value;
	}

	internal ObjectKind GetTargetKind()
	{
		return _targetKind;
	}

	internal void SetTargetKind(ObjectKind value)
	{
		_targetKind = value;
	}

	internal bool GetIsOnline()
	{
		return _isOnline;
	}

	internal void SetIsOnline(bool value)
	{
		_isOnline = value;
	}

	internal LockLevel GetLockMode()
	{
		return _lockMode;
	}

	internal void SetLockMode(LockLevel value)
	{
		_lockMode = value;
	}

	internal bool GetIsNoLock()
	{
		return _isNoLock;
	}

	internal void SetIsNoLock(bool value)
	{
		_isNoLock = value;
	}

	internal bool GetIsIfExists()
	{
		return _isIfExists;
	}

	internal void SetIsIfExists(bool value)
	{
		_isIfExists = value;
	}

	internal bool GetIsRestrict()
	{
		return _isRestrict;
	}

	internal void SetIsRestrict(bool value)
	{
		_isRestrict = value;
	}

	internal bool GetIsDeferred()
	{
		return _isDeferred;
	}

	internal void SetIsDeferred(bool value)
	{
		_isDeferred = value;
	}

	internal bool GetIsForce()
	{
		return _isForce;
	}

	internal void SetIsForce(bool value)
	{
		_isForce = value;
	}

	/// <summary>
	/// Enabled and disabled are two separate flags rather than one three-state value. Readers must
	/// check both to tell "neither" apart from either state, and nothing here stops both being
	/// true.
	/// </summary>
	internal bool GetIsEnabledFlag()
	{
		return _isEnabledFlag;
	}

	internal void SetIsEnabledFlag(bool value)
	{
		_isEnabledFlag = value;
	}

	internal bool GetIsDisabledFlag()
	{
		return _isDisabledFlag;
	}

	internal void SetIsDisabledFlag(bool value)
	{
		_isDisabledFlag = value;
	}

	/// <summary>
	/// The on/off setting is its own enum value, separate from the enabled and disabled flags.
	/// </summary>
	internal OnOff GetOnOffSetting()
	{
		return _onOffSetting;
	}

	internal void SetOnOffSetting(OnOff value)
	{
		_onOffSetting = value;
	}

	internal bool GetIsStatistics()
	{
		return _isStatistics;
	}

	internal void SetIsStatistics(bool value)
	{
		_isStatistics = value;
	}

	internal bool GetIsIndexed()
	{
		return _isIndexed;
	}

	internal void SetIsIndexed(bool value)
	{
		_isIndexed = value;
	}

	internal ObjectKind GetSecondaryKind()
	{
		return _secondaryKind;
	}

	internal void SetSecondaryKind(ObjectKind value)
	{
		_secondaryKind = value;
	}

	internal bool GetIsPartitioned()
	{
		return _isPartitioned;
	}

	internal void SetIsPartitioned(bool value)
	{
		_isPartitioned = value;
	}

	/// <summary>
	/// With-no-check is stored apart from the with-check flag, so neither, either or both may be
	/// set.
	/// </summary>
	internal bool GetIsWithNoCheck()
	{
		return _isWithNoCheck;
	}

	internal void SetIsWithNoCheck(bool value)
	{
		_isWithNoCheck = value;
	}

	internal bool GetIsAll()
	{
		return _isAll;
	}

	internal void SetIsAll(bool value)
	{
		_isAll = value;
	}

	internal bool GetIsSchemaBound()
	{
		return _isSchemaBound;
	}

	internal void SetIsSchemaBound(bool value)
	{
		_isSchemaBound = value;
	}

	internal bool GetIsReplicated()
	{
		return _isReplicated;
	}

	internal void SetIsReplicated(bool value)
	{
		_isReplicated = value;
	}

	/// <summary>
	/// The setter stores the node and then re-parents it to this statement. A null value only
	/// clears the field and leaves the old child's parent link unchanged.
	/// </summary>
	[Child]
	internal QualifiedNameExpression Target
	{
		get { return _target; }
		set
		{
			_target = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QualifiedNameExpression Source
	{
		get { return _source; }
		set
		{
			_source = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal TExpression Condition
	{
		get { return _condition; }
		set
		{
			_condition = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal TExpression Value
	{
		get { return _value; }
		set
		{
			_value = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Body takes a Teradata statement, so one statement can be nested as the child of another
	/// here.
	/// </summary>
	[Child]
	internal TStatement Body
	{
		get { return _body; }
		set
		{
			_body = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal LimitClause2 Definition
	{
		get { return _definition; }
		set
		{
			_definition = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode Reference
	{
		get { return _reference; }
		set
		{
			_reference = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QualifiedNameExpression NewName
	{
		get { return _newName; }
		set
		{
			_newName = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode OldReference
	{
		get { return _oldReference; }
		set
		{
			_oldReference = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode Partner
	{
		get { return _partner; }
		set
		{
			_partner = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode Secondary
	{
		get { return _secondary; }
		set
		{
			_secondary = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode Tertiary
	{
		get { return _tertiary; }
		set
		{
			_tertiary = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// The ??= creates each owned list once, with this node as owner. Adding to Names is therefore
	/// enough to attach an element, with no separate setter call.
	/// </summary>
	[Child]
	internal OwnedList<QualifiedNameExpression> Names
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _names ??= new OwnedList<QualifiedNameExpression>(this); }
	}

	[Child]
	internal OwnedList<DataTypeNode2> Options
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _options ??= new OwnedList<DataTypeNode2>(this); }
	}

	[Child]
	internal OwnedList<PrivilegeStatement> ColumnNames
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _columnNames ??= new OwnedList<PrivilegeStatement>(this); }
	}

	[Child]
	internal OwnedList<TExpression> Expressions
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _expressions ??= new OwnedList<TExpression>(this); }
	}

	[Child]
	internal OwnedList<QuantifiedSourceNode> Parameters
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get { return _parameters ??= new OwnedList<QuantifiedSourceNode>(this); }
	}

	/// <summary>
	/// The node name comes from the string resolver, looked up by a fixed key.
	/// </summary>
	public override string NodeName => StringResolver.GetString(-322619415);

	/// <summary>
	/// Single children are visited first in declaration order, from Target through Tertiary. Then
	/// come Names, Options, ColumnNames, Expressions and Parameters, each element in list order,
	/// and the base statement last.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Target != null) { visitor.Visit(Target); }
		if (Source != null) { visitor.Visit(Source); }
		if (Condition != null) { visitor.Visit(Condition); }
		if (Value != null) { visitor.Visit(Value); }
		if (Body != null) { visitor.Visit(Body); }
		if (Definition != null) { visitor.Visit(Definition); }
		if (Reference != null) { visitor.Visit(Reference); }
		if (NewName != null) { visitor.Visit(NewName); }
		if (OldReference != null) { visitor.Visit(OldReference); }
		if (Partner != null) { visitor.Visit(Partner); }
		if (Secondary != null) { visitor.Visit(Secondary); }
		if (Tertiary != null) { visitor.Visit(Tertiary); }
		// Reading a list property allocates it if needed, so these null checks always pass. After
		// one visit all five list fields are allocated. Null elements are skipped.
		if (Names != null) { foreach (var el in Names) { if (el != null) { visitor.Visit(el); } } }
		if (Options != null) { foreach (var el in Options) { if (el != null) { visitor.Visit(el); } } }
		if (ColumnNames != null) { foreach (var el in ColumnNames) { if (el != null) { visitor.Visit(el); } } }
		if (Expressions != null) { foreach (var el in Expressions) { if (el != null) { visitor.Visit(el); } } }
		if (Parameters != null) { foreach (var el in Parameters) { if (el != null) { visitor.Visit(el); } } }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}

/// <summary>
/// Holds one qualified name as a child, alongside a separate enabled flag. The flag is stored
/// independently, so a clause can be present while the flag is false.
/// </summary>
internal sealed class OptionalClause : AstNode
{
	private bool _enabled;
	private QualifiedNameExpression _clause;

	public OptionalClause(TextRange range) : base(range) { }

	internal bool GetEnabled()
	{
		return _enabled;
	}

	/// <summary>
	/// A plain write. Setting the flag does not add or remove the Clause child.
	/// </summary>
	internal void SetEnabled(bool value)
	{
		_enabled = value;
	}

	[Child]
	internal QualifiedNameExpression Clause
	{
		get { return _clause; }
		set
		{
			_clause = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322516125);

	/// <summary>
	/// The clause is visited only if set, and the base node's children follow it.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Clause != null) { visitor.Visit(Clause); }
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
