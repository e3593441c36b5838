/*
 * Table constraint contract whose single member reports whether the constraint is a foreign key.
 */
namespace Parser.Base.Interfaces.Ast;

public interface ITableConstraint
{
    bool IsForeignKey();
}
