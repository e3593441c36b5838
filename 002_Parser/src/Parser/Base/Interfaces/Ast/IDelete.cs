namespace Parser.Base.Interfaces.Ast;

/// <summary>
/// Marks a node that is a DELETE statement (the T-SQL DeleteStatement nodes implement it).
/// </summary>
public interface IDelete
{
}
