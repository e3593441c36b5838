/*
 * Holds a list of query option nodes that is created on first use and owned by this clause. A
 * visitor walks the options in list order and skips null entries. The base node's own children are
 * visited after them.
 */
namespace Parser.TSQL.Base.Ast;

public class OptionClause : Parser.Base.AstNode
{
	private Parser.Base.OwnedList<QueryOptionNode> options;

	[Parser.Base.Child]
	internal Parser.Base.OwnedList<QueryOptionNode> Options
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
		get => options ?? (options = new Parser.Base.OwnedList<QueryOptionNode>(this));
	}

	public override string NodeName => StringResolver.GetString(-322543360);

	public OptionClause(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Options != null)
		{
			Parser.Base.OwnedList<QueryOptionNode> optionList = Options;
			foreach (QueryOptionNode item in optionList)
			{
				if (item != null)
				{
					visitor.Visit(item);
				}
			}
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
