/*
 * A column for a SAP SQL Anywhere table that writes its own column line for a CREATE TABLE
 * statement. The line is built from the column's name, type, increment flag, nullability and
 * default.
 */
using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.SybaseAsa
{
    /// <summary>
    /// Sybase Asa Column
    /// </summary>
    public class SybaseAsaColumn : TableColumn
    {
        /// <summary>
        /// Constructs a new instance.
        /// </summary>
        /// <param name="colName">The column name</param>
        /// <param name="engine">The engine</param>
        public SybaseAsaColumn(string colName, IEngine engine) : base(colName, engine)
        {
        }

        /// <summary>
        /// Builds the SybaseAsa version of the column definition, which can be used
        /// with CREATE TABLE statements.
        /// </summary>
        public override string Ddl(IDatabase db, bool transformDefault)
        {
            // Builds a tab-indented line: the name as expanded by the database, then a space and
            // the data type's text.
            StringBuilder sb = new StringBuilder();
            sb.Append('\t');
            sb.Append(db.Expanded(Name));
            sb.Append(' ');

            sb.Append($"{DataType}");

            // Adds fixed resolved fragments for the increment flag and for the nullability
            // setting. The nullability fragment is always written, whichever way NotNull is set.
            sb.Append(Incrementing ? StringResolver.GetString(1332407748) : string.Empty);
            sb.Append(NotNull ? StringResolver.GetString(1332257752) : StringResolver.GetString(1332257732));
            // The default is written only when HasDefault allows one for this type and its text is
            // not empty.
            if (HasDefault(Engine, DataType.ColumnType) &&
                !(string.IsNullOrEmpty(Default?.ToString())))
            {
                sb.Append(StringResolver.GetString(1332257381) + Default?.ToString());
            }

            return sb.ToString();
        }        
    }
}
