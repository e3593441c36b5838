/*
 * Plain options record for table creation; it is not an AST node, carries no text range and is
 * never visited.
 */
namespace Parser.Omni.Ast;

public sealed class TableCreationFlags
{
	public bool IsTemporary { get; init; }
	public bool IfNotExists { get; init; }
	
	public bool Default { get; init; }
	
	public LocalityType Locality { get; init; }

	public bool IsUnlogged { get; init; }
}
