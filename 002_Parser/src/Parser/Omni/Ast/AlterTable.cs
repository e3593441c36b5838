/*
 * An ALTER TABLE statement with a table name and a list of alteration items, both settable after
 * construction. The walk visits the name, then each non-null item in array order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;


public sealed partial class AlterTable(TextRange textRange) : Statement(textRange)
{
	[Child] public FullName?			TableName			{ get; set; }
	[Child] public AlterTableItem[]?	Items				{ get; set; }
	

	public override string NodeName => "ALTER TABLE";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(TableName is not null)
			visitor.Visit(TableName);
		if(Items is not null)
			foreach(var c in Items)
				if (c is not null)
					visitor.Visit(c);
		
		base.AcceptChildren(ref visitor);
	}
}
