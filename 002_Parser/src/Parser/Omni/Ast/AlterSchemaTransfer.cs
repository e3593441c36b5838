/*
 * Moves an object into another schema. The destination schema identifier is visited first, then
 * the fully qualified source name, each only when it is set.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AlterSchemaTransfer(TextRange textRange): Statement(textRange)
{
	[Child]	public Identifier?			DestinationSchema	{ get; init; }
	[Child]	public FullName?			Source				{ get; init; }
	
	public override string NodeName => "ALTER SCHEMA";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(DestinationSchema is not null)
			visitor.Visit(DestinationSchema);
		if(Source is not null)
			visitor.Visit(Source);
		
		base.AcceptChildren(ref visitor);
	}
}
