/*
 * Models a relationship from a source table to the table it references, keeping the constraint
 * name and ConstraintType together with the relation columns on both sides. The constructor stores
 * every argument unchanged, and the properties read and write those fields directly, so no copying
 * or checks happen anywhere.
 */
using Meta.Model;

namespace Meta.Seeder
{
    /// <summary>
    /// Representing a relationship between two tables.
    /// <para>Each <see cref="SeederTableRelation"/> identifies a specific
    /// source table along with the foreign keys and their referenced columns
    /// in a target table.</para>
    /// </summary>
    public class SeederTableRelation
    {
        private QualifiedName tableName;
        private string name;
        private ConstraintType type;
        /// <summary>
        /// These arrays are shared with the caller rather than copied, so element changes made
        /// elsewhere are visible here.
        /// </summary>
        private SeederTableRelationColumn[] columns;
        private SeederTableRelationColumn[] foreignColumns;
        private QualifiedName foreignTableName;
        /// <summary>
        /// The parameter order matches SeederTableContraints, so the same argument list can build
        /// either class.
        /// </summary>
        public SeederTableRelation(
            QualifiedName tableName,
            string name,
            ConstraintType type,
            SeederTableRelationColumn[] columns,
            QualifiedName foreignTableName,
            SeederTableRelationColumn[] foreignColumns)
        {
            this.tableName = tableName;
            this.name = name;
            this.type = type;
            this.columns = columns;
            this.foreignColumns = foreignColumns;
            this.foreignTableName = foreignTableName;
        }
        public QualifiedName TableName
        {
            get => tableName;
            set => tableName = value;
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

        public QualifiedName IsUniqueKey
        {
            get => foreignTableName;
            set => foreignTableName = value;
        }
    }
}
