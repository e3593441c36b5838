namespace Parser.Base.Interfaces.Ast;

/// <summary>
/// Marks a node that is a MERGE statement (the T-SQL MergeStatement nodes implement it).
/// </summary>
public interface IMerge
{
}
