/*
 * Holds a parsed CREATE FUNCTION statement. The function kind and the schema-binding flag are
 * plain values, the name, return type and other clauses are single owned children, and parameters
 * and return columns are lazily created owned lists. Through ICreateFunction and
 * IObjectDeclaration it reports itself as a function declaration named by FunctionName, and
 * ReturnsDataSet tells callers whether it yields rows. AcceptChildren visits the single children
 * in declaration order, then parameters, then return columns, then the base children.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using DataType = Parser.TSQL.Base.DataType;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal sealed class CreateFunctionStatement : Statement, ICreateFunction, IObjectDeclaration, IStatement, AlterableStatement
{
	private FunctionType _functionType;
	private bool _schemaBound;
	private OwnedList<OptionFlagsNode>? _parameters;
	private OwnedList<FunctionOptionsNode>? _returnColumns;
	private FullyQualifiedNameNode? _functionName;
	private DataTypeReference? _returnType;
	private StatementBlock3? _functionOptions;
	private SelectStatement? _declaration;
	private SimpleName? _setOptions;
	private SimpleName? _withOptions;
	private SimpleName? _asClause;
	private StatementAndBlockNode? _returnTable;
	private SimpleName? _executeAs;

	public CreateFunctionStatement(TextRange text) : base(text)
	{
	}

	internal FunctionType GetFunctionType() => _functionType;

	internal void SetFunctionType(FunctionType value) => _functionType = value;

	public bool GetSchemaBound() => _schemaBound;

	public void SetSchemaBound(bool value) => _schemaBound = value;

	[Child]
	internal FullyQualifiedNameNode? FunctionName
	{
		get => _functionName;
		set
		{
			_functionName = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DataTypeReference? ReturnType
	{
		get => _returnType;
		set
		{
			_returnType = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal StatementBlock3? FunctionOptions
	{
		get => _functionOptions;
		set
		{
			_functionOptions = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SelectStatement? Declaration
	{
		get => _declaration;
		set
		{
			_declaration = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName? SetOptions
	{
		get => _setOptions;
		set
		{
			_setOptions = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName? WithOptions
	{
		get => _withOptions;
		set
		{
			_withOptions = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName? AsClause
	{
		get => _asClause;
		set
		{
			_asClause = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal StatementAndBlockNode? ReturnTable
	{
		get => _returnTable;
		set
		{
			_returnTable = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName? ExecuteAs
	{
		get => _executeAs;
		set
		{
			_executeAs = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Reading Parameters or ReturnColumns creates an empty list owned by this node, so callers
	/// never get null. AcceptChildren tests the fields, so a visit never creates an unread list.
	/// </summary>
	[Child]
	internal OwnedList<OptionFlagsNode> Parameters => _parameters ??= new OwnedList<OptionFlagsNode>(this);

	[Child]
	internal OwnedList<FunctionOptionsNode> ReturnColumns => _returnColumns ??= new OwnedList<FunctionOptionsNode>(this);

	/// <summary>
	/// FunctionName is returned as the declared name, so the declared name is null until the name
	/// child is set.
	/// </summary>
	public IFullName? DeclaredName => FunctionName;

	/// <summary>
	/// This is always Function, whatever GetFunctionType returns.
	/// </summary>
	public Meta.MetadataObjectType ObjectType => Meta.MetadataObjectType.Function;

	public bool ReturnsDataSet
	{
		get
		{
			// Example: with ReturnType null, the null-conditional yields null, which is not equal
			// to DataType.Table, so the result rests on ExecuteAs alone. A set ExecuteAs makes the
			// result true even for a scalar return type.
			return ReturnType?.GetDataType() == DataType.Table || ExecuteAs != null;
		}
	}

	public override string NodeName => StringResolver.GetString(-322514518);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (FunctionName is not null) visitor.Visit(FunctionName);
		if (ReturnType is not null) visitor.Visit(ReturnType);
		if (FunctionOptions is not null) visitor.Visit(FunctionOptions);
		if (Declaration is not null) visitor.Visit(Declaration);
		if (SetOptions is not null) visitor.Visit(SetOptions);
		if (WithOptions is not null) visitor.Visit(WithOptions);
		if (AsClause is not null) visitor.Visit(AsClause);
		if (ReturnTable is not null) visitor.Visit(ReturnTable);
		if (ExecuteAs is not null) visitor.Visit(ExecuteAs);
		if (_parameters is not null)
			foreach (var item in _parameters)
				if (item is not null)
					visitor.Visit(item);
		if (_returnColumns is not null)
			foreach (var item in _returnColumns)
				if (item is not null)
					visitor.Visit(item);
		base.AcceptChildren(ref visitor);
	}
}
