/*
 * Statement that alters a table: the table's name, and the columns of the key and reference
 * constraints it adds.
 */
namespace Parser.Base.Interfaces.Ast;

public interface IAlterTable : IStatement
{
    IFullName DeclaredTableName { get; }

    IReadOnlyList<IIdentifier> Columns { get; }

    IReadOnlyList<IIdentifier> ReferencedColumns { get; }

    IFullName? ReferencedTable { get; }

    IReadOnlyList<IIdentifier> PrimaryColumns { get; }

    IReadOnlyList<IIdentifier> UniqueColumns { get; }
}
