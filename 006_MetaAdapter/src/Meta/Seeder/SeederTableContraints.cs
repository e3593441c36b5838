/*
 * Holds one named constraint that links a table to a foreign table: its ConstraintType plus an
 * array of relation columns on each side. The constructor stores each argument as given, and every
 * property reads and writes the same backing field, with no copying or validation.
 */
using Meta.Model;
namespace Meta.Seeder
{
    public class SeederTableContraints
    {
        private QualifiedName tableName;
        private QualifiedName foreignTableName;
        private string name;
        private ConstraintType type;
        private SeederTableRelationColumn[] columns;
        private SeederTableRelationColumn[] foreignColumns;
        /// <summary>
        /// The arrays are kept by reference, so later changes the caller makes to their elements
        /// show through Columns and ForeignColumns.
        /// </summary>
        public SeederTableContraints(
            QualifiedName tableName,
            string name,
            ConstraintType type,
            SeederTableRelationColumn[] columns,
            QualifiedName foreignTableName,
            SeederTableRelationColumn[] foreignColumns)
        {
            this.tableName = tableName;
            this.foreignTableName = foreignTableName;
            this.name = name;
            this.type = type;
            this.columns = columns;
            this.foreignColumns = foreignColumns;
        }
        public QualifiedName TableName
        {
            get => tableName;
            set => tableName = value;
        }
        public QualifiedName ForeignTableName
        {
            get => foreignTableName;
            set => foreignTableName = value;
        }
        public string Name
        {
            get => name;
            set => name = value;
        }
        public ConstraintType Type
        {
            get => type;
            set => type = value;
        }
        public SeederTableRelationColumn[] Columns
        {
            get => columns;
            set => columns = value;
        }
        public SeederTableRelationColumn[] ForeignColumns
        {
            get => foreignColumns;
            set => foreignColumns = value;
        }
    }
}
