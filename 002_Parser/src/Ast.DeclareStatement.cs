/*
 * Represents every Db2 DECLARE form (variable, cursor, condition or handler) in one node whose
 * Kind tag decides which parts matter. The parser sets the tag, flags and children.
 * ToOmniStatement reads the tag and builds the matching Omni statement from Names, DataType,
 * DefaultValue and CursorQuery. The handler parts (action, continue flag, Items, Condition,
 * HandlerBody) and the cursor flags are held here but are not carried into the Omni form built
 * below.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
using Omni = Parser.Omni;

internal sealed class DeclareStatement : Parser.Db2.Ast.Statement
{
	private DeclareKind _kind;
	private bool _isScrollable;
	private bool _isInsensitive;
	private HandlerActionType _handlerAction;
	private bool _isHandlerContinue;
	private bool _isExpressionWithin;
	private OwnedList<IdentifierExpression> _names;
	private OwnedList<HandlerConditionNode> _items;
	private DataTypeNode _dataType;
	private Expression _defaultValue;
	private QualifiedName2 _label;
	private Expression _condition;
	private Parser.Db2.Ast.Statement _handlerBody;
	private Parser.Db2.Ast.Statement _cursorQuery;

	public DeclareStatement(TextRange textRange) : base(textRange)
	{
	}

	/// <summary>
	/// Only the first name is used for cursors and conditions. An empty Names list gives a null
	/// name instead of throwing.
	/// </summary>
	internal Omni.Ast.Statement ToOmniStatement()
	{
		switch (GetKind())
		{
			// The query is converted only when CursorQuery is a SubquerySelectStatement2. Any
			// other statement, or none, leaves Query null. The cast through object lets the
			// as-test compile whatever the static relation between the two types.
			case DeclareKind.Cursor    : return new Omni.Ast.DeclareCursor(TextRange)
			{
				Name  = Names.Count > 0 ? Names[0].ToOmniIdentifier() : null,
				Query = ((object)CursorQuery as SubquerySelectStatement2)?.Query.BuildSubquery()
			};
			case DeclareKind.Condition : return new Omni.Ast.DeclareException(TextRange)
			{
				Name  = Names.Count > 0 ? Names[0].ToOmniIdentifier() : null,
			};
			// A handler maps to an empty DeclareHandler that carries only the text range.
			case DeclareKind.Handler   : return new Omni.Ast.DeclareHandler(TextRange);
		}
		// Any other kind is treated as a variable declaration with one item per name, each sharing
		// the same data type and default. DataType and DefaultValue are converted once per name.
		// For DECLARE a, b INT DEFAULT 0 this gives two items, both typed INT with default 0. An
		// empty Names list yields an empty Items array.
		return new Omni.Ast.VariableDeclaration(TextRange)
		{
			Items = Names.Select(a => new Omni.Ast.VariableDeclarationItem(a.TextRange)
			{
				Name        = a.ToOmniIdentifier(),
				VarDataType = DataType?.ToDefinition(),
				Default     = DefaultValue?.AsOmniExpression(),
			}).ToArray()
		};
	}

	internal DeclareKind GetKind() => _kind;

	internal void SetKind(DeclareKind value) => _kind = value;

	internal bool GetIsScrollable() => _isScrollable;

	internal void SetIsScrollable(bool value) => _isScrollable = value;

	internal bool GetIsInsensitive() => _isInsensitive;

	internal void SetIsInsensitive(bool value) => _isInsensitive = value;

	internal HandlerActionType GetHandlerAction() => _handlerAction;

	internal void SetHandlerAction(HandlerActionType value) => _handlerAction = value;

	internal bool GetIsHandlerContinue() => _isHandlerContinue;

	internal void SetIsHandlerContinue(bool value) => _isHandlerContinue = value;

	internal bool GetIsExpressionWithin() => _isExpressionWithin;

	internal void SetIsExpressionWithin(bool value) => _isExpressionWithin = value;

	[Child]
	internal DataTypeNode DataType
	{
		get => _dataType;
		set
		{
			_dataType = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal Expression DefaultValue
	{
		get => _defaultValue;
		set
		{
			_defaultValue = value;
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
	internal Expression Condition
	{
		get => _condition;
		set
		{
			_condition = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal Parser.Db2.Ast.Statement HandlerBody
	{
		get => _handlerBody;
		set
		{
			_handlerBody = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal Parser.Db2.Ast.Statement CursorQuery
	{
		get => _cursorQuery;
		set
		{
			_cursorQuery = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Names and Items are created on first read and owned by this node, so they are never null
	/// through these getters.
	/// </summary>
	[Child]
	internal OwnedList<IdentifierExpression> Names
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _names ??= new OwnedList<IdentifierExpression>(this);
	}

	[Child]
	internal OwnedList<HandlerConditionNode> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _items ??= new OwnedList<HandlerConditionNode>(this);
	}

	public override string NodeName => StringResolver.GetString(-322513967);

	/// <summary>
	/// Visits the single children in declaration order, then every non-null name, then every
	/// non-null handler condition, then base children.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (DataType != null)
			visitor.Visit(DataType);
		if (DefaultValue != null)
			visitor.Visit(DefaultValue);
		if (Label != null)
			visitor.Visit(Label);
		if (Condition != null)
			visitor.Visit(Condition);
		if (HandlerBody != null)
			visitor.Visit(HandlerBody);
		if (CursorQuery != null)
			visitor.Visit(CursorQuery);
		if (Names != null)
		{
			foreach (var name in Names)
			{
				if (name != null)
					visitor.Visit(name);
			}
		}
		if (Items != null)
		{
			foreach (var item in Items)
			{
				if (item != null)
					visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
