/*
 * Walks every fully qualified name below the compilation unit root and adds the name's database
 * part to the caller's set when the name sits in an object-naming position. The set decides
 * duplicate and case handling, and a unit that is not an AstNode adds nothing.
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.Base
{
    /// <summary>
    /// Collects the database names of object identifiers whose FQN is <c>database.object...</c>.
    /// </summary>
    public static class ReferencedDatabaseNames
    {
        /// <summary>
        /// Adds <c>Parent2</c> for each database-level object identifier under the root.
        /// Identifiers whose <c>Parent2</c> is not set are skipped.
        /// </summary>
        /// <param name="unit">Compilation unit root.</param>
        /// <param name="databaseNames">Target set (e.g. <see cref="HashSet{T}"/> with <see cref="System.StringComparer.OrdinalIgnoreCase"/> for SQL Server).</param>
        public static void Collect(BaseCompilationUnit unit, ISet<string> databaseNames)
        {
            if (unit is not AstNode root) return;

            foreach (var descendant in root.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>())
            {
                // Names that carry no database part are skipped.
                if (!descendant.FullName2.HasParent2()) continue;
                // The name must be the object that its parent names; for query specifications,
                // foreign keys, synonyms and declarations only the specific child counts, so a
                // qualified name elsewhere in a foreign key is ignored.
                if (!IsDatabaseObjectReference(descendant)) continue;

                // ISet.Add leaves the set unchanged when the name is already present.
                databaseNames.Add(descendant.FullName2.Parent2!);
            }
        }

        /// <summary>
        /// Returns true when <paramref name="node"/> names a database-level object in its parent
        /// (e.g. the target of a statement or the name of a declared object), so its Parent2
        /// is a referenced database name.
        /// </summary>
        private static bool IsDatabaseObjectReference(FullyQualifiedNameNode node)
        {
            // Parent node types where the child names a database-level object.
            return node.ParentNode switch
            {
                NamedObjectReference => true,
                ExecuteAsStatement => true,
                InsertStatement => true,
                UpdateStatement2 => true,
                DeleteStatement => true,
                IAlterTable => true,
                IDrop => true,
                QuerySpecification qs => ReferenceEquals(qs.WhereClause, node),
                ForeignKeyConstraint fk => ReferenceEquals(fk.ReferencedTable, node),
                CreateSynonymStatement synonym => ReferenceEquals(synonym.TargetName, node) || ReferenceEquals(synonym.SynonymName, node),
                IObjectDeclaration declaration => ReferenceEquals(declaration.DeclaredName, node),
                _ => false
            };
        }
    }
}
