namespace Parser.Base.Interfaces.Ast;

/// <summary>
/// Marks a node that is a UPDATE statement (the T-SQL UpdateStatement nodes implement it).
/// </summary>
public interface IUpdate
{
}
