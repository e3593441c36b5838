/*
 * Contract for a parsed table definition with three outputs: its create script without
 * constraints, its constraints as separate alter statements each tagged with a constraint type,
 * and its metadata records.
 */
using System.Collections.Generic;
using Meta.Model;
using Meta.Seeder;

namespace Parser.Base.Interfaces.Ast;

public interface ITableDescriptor
{
    string ToDdlNoConstraints();

    /// <summary>
    /// ConstraintType here resolves through the imported namespaces, not to the internal Parser.Db2
    /// enum of the same name.
    /// </summary>
    IReadOnlyList<(string Ddl, ConstraintType Type)> ConstraintsToAlterTables();

    IReadOnlyList<TableDescriptor> GetMetadata();
}
