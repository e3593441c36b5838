/*
 * Base for statement nodes that adds a binding scope. The scope starts null and this class never
 * sets it itself; callers assign it from outside.
 */
using Parser;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces.Ast;
namespace Parser.TSQL.Base.Ast;

public abstract class Statement : Parser.Base.AstNode, Parser.Base.Interfaces.Ast.IStatement
{
	private Parser.Base.Binding.Scope scope;

	public Parser.Base.Binding.Scope Scope
	{
		get
		{
			return scope;
		}
		set
		{
			scope = value;
		}
	}

	protected Statement(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}
}
