/*
 * Records a QualifiedName with a column name and a schema string; all three are set in the
 * constructor and can be replaced through plain properties without any checks.
 */
using Meta.Model;
namespace Meta.Seeder
{
    public class SeederXmlCollection
    {
        private QualifiedName name;
        private string columnName;
        private string schema;
        public SeederXmlCollection(QualifiedName name, string columnName, string schema)
        {
            this.name = name;
            this.columnName = columnName;
            this.schema = schema;
        }
        public QualifiedName Name
        {
            get => name;
            set => name = value;
        }
        public string ColumnName
        {
            get => columnName;
            set => columnName = value;
        }
        public string Schema
        {
            get => schema;
            set => schema = value;
        }
    }
}
