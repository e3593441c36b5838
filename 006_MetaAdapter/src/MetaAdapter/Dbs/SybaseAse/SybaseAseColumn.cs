/*
 * Writes one tab-indented column line for Sybase ASE table DDL: the expanded name, the data type,
 * IDENTITY when auto-incrementing, an explicit NULL or NOT NULL, then an optional DEFAULT.
 */
using System.Text;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.SybaseAse
{
    public class SybaseAseColumn : TableColumn
    {
        public SybaseAseColumn(string colName, IEngine engine) : base(colName, engine)
        {
        }

        public override string Ddl(IDatabase db, bool transformDefault)
        {
            var sb = new StringBuilder();
            sb.Append('\t');
            sb.Append(db.Expanded(Name));
            sb.Append(' ');
            var type = DataType.ToString();
            sb.Append($"{type}");
            sb.Append(Incrementing ? " IDENTITY" : string.Empty);
            sb.Append(NotNull ? " NOT NULL" : " NULL");
            // DEFAULT is left out when the engine reports no default for this column type or the
            // default text is empty; transformDefault is ignored.
            if (!HasDefault(Engine, DataType.ColumnType) || string.IsNullOrEmpty(Default?.ToString()))
            {
                return sb.ToString();
            }

            sb.Append(" DEFAULT " + Default);
            
            return sb.ToString();
        }
    }
}
