/*
 * Models one select block, made of a distinct flag and six clause nodes, and converts it into the
 * shared query model. ToOmniQueryBlock copies the block's text range and asks each present clause
 * for its own conversion, so this node only assembles the results. AcceptChildren walks the same
 * clauses in select, into, from, where, group by, having order.
 */
using System.Collections.Immutable;
using Parser.Db2;
using Parser.Base;

internal sealed class SelectBlockNode : Parser.Base.AstNode
{
	private bool distinct;

	private SelectListNode selectList;

	private QualifiedName2 into;

	private FromClause2 from;

	private WhereClauseNode where;

	private GroupByStatement groupBy;

	private Parser.Db2.Ast.Expression having;

	[Parser.Base.Child]
	internal SelectListNode SelectList
	{
		get
		{
			return selectList;
		}
		set
		{
			selectList = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal QualifiedName2 Into
	{
		get
		{
			return into;
		}
		set
		{
			into = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal FromClause2 From
	{
		get
		{
			return from;
		}
		set
		{
			from = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal WhereClauseNode Where
	{
		get
		{
			return where;
		}
		set
		{
			where = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal GroupByStatement GroupBy
	{
		get
		{
			return groupBy;
		}
		set
		{
			groupBy = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal Parser.Db2.Ast.Expression Having
	{
		get
		{
			return having;
		}
		set
		{
			having = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322518686);

	public SelectBlockNode(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	internal Parser.Omni.Ast.QueryBlock ToOmniQueryBlock()
	{
		Parser.Omni.Ast.QueryBlock queryBlock = new Parser.Omni.Ast.QueryBlock(TextRange);
		queryBlock.Distinct = IsDistinct();
		// SelectList is the one clause converted without a null check, so a block must have its
		// select list set before conversion.
		queryBlock.SelectList = SelectList.ToOmniSelectList();
		// Absent clauses stay null in the result rather than becoming empty clauses; for example,
		// a block with no FROM yields From equal to null.
		queryBlock.From = From?.ToOmniFromClause();
		queryBlock.Where = Where?.ToOmniWhereClause();
		queryBlock.GroupBy = GroupBy?.ToOmniGroupBy();
		Parser.Omni.Ast.HavingClause havingClause;
		// Having is held as a bare expression, so it is wrapped in a new HavingClause that carries
		// the expression's own text range.
		if (Having != null)
		{
			havingClause = new Parser.Omni.Ast.HavingClause(Having.TextRange)
			{
				Expression = Having.AsOmniExpression()
			};
		}
		else
		{
			havingClause = null;
		}
		queryBlock.Having = havingClause;
		// The single INTO target becomes a one-element Expressions array, wrapped in an IntoClause
		// that keeps the target's own text range.
		queryBlock.Into = ((Into == null) ? null : new Parser.Omni.Ast.IntoClause(Into.TextRange)
		{
			Expressions = new[] { Into.AsOmniExpression() }
		});
		return queryBlock;
	}

	internal bool IsDistinct()
	{
		return distinct;
	}

	internal void SetDistinct(bool value)
	{
		distinct = value;
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (SelectList != null)
		{
			visitor.Visit(SelectList);
		}
		if (Into != null)
		{
			visitor.Visit(Into);
		}
		if (From != null)
		{
			visitor.Visit(From);
		}
		if (Where != null)
		{
			visitor.Visit(Where);
		}
		if (GroupBy != null)
		{
			visitor.Visit(GroupBy);
		}
		if (Having != null)
		{
			visitor.Visit(Having);
		}
		base.AcceptChildren(ref visitor);
	}
}
