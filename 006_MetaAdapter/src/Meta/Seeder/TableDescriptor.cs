/*
 * Describes one table constraint for the seeder: its type, the key, unique and foreign-key
 * columns, the referenced table and columns, and an optional check constraint. The column lists
 * default to empty arrays, so they are not null unless set to null.
 */
using Meta.Model;
using System;
using System.Collections.Generic;

namespace Meta.Seeder {
    public sealed record TableDescriptor {
        public IReadOnlyList<QualifiedName> ForeignKeyColumns { get; init; } = Array.Empty<QualifiedName>();
        public IReadOnlyList<QualifiedName> ReferencedColumns { get; init; } = Array.Empty<QualifiedName>();
        public QualifiedName ReferencedTable { get; init; }
        public IReadOnlyList<QualifiedName> PrimaryKeyColumns { get; init; } = Array.Empty<QualifiedName>();
        public IReadOnlyList<QualifiedName> UniqueColumns { get; init; } = Array.Empty<QualifiedName>();

        /// <summary>
        /// Unlike the init-only members, this can still be assigned after the record is built.
        /// </summary>
        public TableColumnConstraint CheckConstraint { get; set; }
        public ConstraintType Type { get; init; }
    }
}
