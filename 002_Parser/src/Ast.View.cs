/*
 * Holds a CREATE VIEW statement built on the T-SQL base statement: a qualified name, a SELECT body
 * and a distribution option node. It serves ICreateView and IObjectDeclaration by returning Name
 * as the declared name and always reporting the View object type. Visitors walk the name, then the
 * body, then the options.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

internal sealed class CreateViewStatement2 : Parser.TSQL.Base.Ast.Statement, ICreateView, IObjectDeclaration, IStatement
{
	private FullyQualifiedNameNode _name;
	private SelectStatement _body;
	private DistributionNode _options;

	public CreateViewStatement2(TextRange textRange) : base(textRange)
	{
	}

	[Child]
	internal FullyQualifiedNameNode Name
	{
		get => _name;
		set
		{
			_name = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SelectStatement Body
	{
		get => _body;
		set
		{
			_body = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal DistributionNode Options
	{
		get => _options;
		set
		{
			_options = value;
			value?.SetParentNode(this);
		}
	}

	public IFullName DeclaredName => Name;

	public Meta.MetadataObjectType ObjectType => Meta.MetadataObjectType.View;

	public override string NodeName => StringResolver.GetString(-322535281);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name != null)
			visitor.Visit(Name);
		if (Body != null)
			visitor.Visit(Body);
		if (Options != null)
			visitor.Visit(Options);
		base.AcceptChildren(ref visitor);
	}
}
