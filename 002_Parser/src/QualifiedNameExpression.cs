/*
 * Represents a name of up to four parts (server, database, schema and object) as an expression. It
 * converts to and from the dialect-neutral full name by mapping each part to its matching slot.
 * The part names also feed a cached FullyQualifiedName, which gives the string form. The object
 * part alone supplies the binding info and the resolved state exposed through the name interfaces.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

internal sealed class QualifiedNameExpression : Parser.Teradata.Ast.Expression, IFullName, INameNode
{
	/// <summary>
	/// Fully qualified name.
	/// </summary>
	private FullyQualifiedName fullyQualifiedName;

	private IdentifierNode server;

	private IdentifierNode database;

	private IdentifierNode schema;

	private IdentifierNode objectName;

	public QualifiedNameExpression(TextRange range) : base(range)
	{
	}

	public QualifiedNameExpression(IdentifierNode server, IdentifierNode database, IdentifierNode schema, IdentifierNode objectName, TextRange range) : this(range)
	{
		Server = server;
		Database = database;
		Schema = schema;
		ObjectName = objectName;
	}

	/// <summary>
	/// Takes its range from the identifier, so name must not be null; server, database and schema
	/// stay null.
	/// </summary>
	public QualifiedNameExpression(IdentifierNode name) : this(name.TextRange)
	{
		ObjectName = name;
	}

	/// <summary>
	/// Server, database and schema map to Parent3, Parent2 and Parent, from outermost to innermost.
	/// ObjectName is converted without a null check, so it must be set first.
	/// </summary>
	internal Parser.Omni.Ast.FullName ToOmniFullName()
	{
		return new Parser.Omni.Ast.FullName(TextRange)
		{
			Parent3 = Server?.ToOmniIdentifier(),
			Parent2 = Database?.ToOmniIdentifier(),
			Parent = Schema?.ToOmniIdentifier(),
			Obj = ObjectName.ToOmniIdentifier()
		};
	}

	/// <summary>
	/// Null input gives null rather than an empty name; otherwise each of the four parts is
	/// converted on its own.
	/// </summary>
	internal static QualifiedNameExpression FromOmniFullName(Parser.Omni.Ast.FullName node)
	{
		if (node == null)
			return null;

		return new QualifiedNameExpression(node.TextRange)
		{
			Server = IdentifierNode.FromOmniIdentifier(node.Parent3),
			Database = IdentifierNode.FromOmniIdentifier(node.Parent2),
			Schema = IdentifierNode.FromOmniIdentifier(node.Parent),
			ObjectName = IdentifierNode.FromOmniIdentifier(node.Obj)
		};
	}

	public override Parser.Omni.Ast.Expression AsOmniExpression() => ToOmniFullName();
	[Parser.Base.Child]
	internal IdentifierNode Server
	{
		get => server;
		set
		{
			server = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal IdentifierNode Database
	{
		get => database;
		set
		{
			database = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal IdentifierNode Schema
	{
		get => schema;
		set
		{
			schema = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal IdentifierNode ObjectName
	{
		get => objectName;
		set
		{
			objectName = value;
			value?.SetParentNode(this);
		}
	}
	public string GetSchemaName2()
	{
		return Schema?.Name;
	}

	public string GetObjectName2()
	{
		return ObjectName?.Name;
	}

	/// <summary>
	/// Built once, on first read, from the four part names; setting a part later leaves the cached
	/// value unchanged, so set all parts first. For schema dbo and object Orders with no server or
	/// database, the arguments are null, null, dbo, Orders.
	/// </summary>
	public FullyQualifiedName FullName2 => fullyQualifiedName ??= new FullyQualifiedName(
		Server?.Name,
		Database?.Name,
		Schema?.Name,
		ObjectName?.Name);

	public string AsString => $"{FullName2}";

	/// <summary>
	/// Info, AssignInfo and IsResolved all go through ObjectName, so each needs it to be set.
	/// </summary>
	public ContextInfo Info => ObjectName.Info;

	public void AssignInfo(ContextInfo info)
		=> ObjectName.AssignInfo(info);

	public bool IsResolved => ObjectName.IsResolved;

	/// <summary>
	/// True only when a schema part is present, whatever the server or database parts hold.
	/// </summary>
	public bool HasSchema() => Schema != null;

	public IIdentifier GetDatabase() => Database;

	public IIdentifier GetSchema() => Schema;

	public IIdentifier GetObject() => ObjectName;

	public override string NodeName => StringResolver.GetString(-322513690);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Server != null)
			visitor.Visit(Server);

		if (Database != null)
			visitor.Visit(Database);

		if (Schema != null)
			visitor.Visit(Schema);

		if (ObjectName != null)
			visitor.Visit(ObjectName);

		base.AcceptChildren(ref visitor);
	}
}
