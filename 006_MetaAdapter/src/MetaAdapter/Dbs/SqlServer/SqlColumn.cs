/*
 * Produces the column line of a SQL Server CREATE TABLE statement and fills in a case-sensitivity
 * collation when none was read. Ddl builds a tab-indented fragment in a fixed order: first the
 * name, then either a computed expression or the type, collation, nullability and default, and
 * last the identity and any constraints. BuildCollation derives Collation from CaseSpecific, so it
 * must run before Ddl for that value to appear in the output.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;
using System.Text;

namespace MetaAdapter.Dbs.SqlServer
{
    public class SqlColumn : TableColumn
    {
        public SqlColumn(string colName, IEngine engine) : base(colName, engine)
        {
        }

        public override string Ddl(IDatabase db, bool transformDefault)
        {
            StringBuilder column = new StringBuilder();
            column.Append('\t');
            column.Append(db.Expanded(Name));
            column.Append(' ');

            if (IsComputed)
            {
                column.Append($" AS {ComputeExpression}");
                if (IsPersisted)
                {
                    column.Append(" PERSISTED ");
                }
            }
            else
            {
                column.Append(DataType);
                if (!string.IsNullOrEmpty(Collation) && DataType.ColumnType != ColumnType.UserDefinedType)
                {
                    column.Append($" COLLATE {Collation}");
                }
                // Identity columns are always written NOT NULL and never get a default clause,
                // whatever NotNull and HasDefault say.
                if (Incrementing)
                {
                    column.Append(" NOT NULL");
                }
                else
                {
                    column.Append(NotNull ? " NOT NULL" : " NULL");
                    if (HasDefault(Engine, DataType.ColumnType))
                    {
                        column.Append(DefaultClause(db, transformDefault));
                    }
                }
            }
            if (Incrementing)
            {
                // A seed of 0 writes a bare IDENTITY whatever the increment; seed 5 with increment
                // 2 writes IDENTITY(5,2).
                column.Append(IncrementingSeed == 0L ? " IDENTITY" : $" IDENTITY({IncrementingSeed},{IncrementingIncrement})");
            }

            // Each constraint follows on the same line after a comma, rendered with false passed
            // as its second argument.
            foreach (var constraint in Constraints)
            {
                column.Append(", CONSTRAINT " + constraint.Ddl(db, false));
            }

            return column.ToString();
        }

        protected override void BuildCollation()
        {
            // Only fills a missing collation on columns that have a character set; a null
            // CaseSpecific leaves Collation null, true gives Latin1_General_CS_AS and false gives
            // Latin1_General_CI_AS.
            if (Collation == null && CharacterSet != null)
            {
                bool? caseSpecific = CaseSpecific;
                if (caseSpecific.HasValue)
                {
                    caseSpecific = CaseSpecific;
                    string collationString;
                    if (caseSpecific.HasValue)
                    {
                        if (caseSpecific.GetValueOrDefault())
                        {
                            collationString = "Latin1_General_CS_AS";
                        }
                        else
                        {
                            collationString = "Latin1_General_CI_AS";
                        }
                    }
                    else
                    {
                        throw new System.Runtime.CompilerServices.SwitchExpressionException(caseSpecific);
                    }

                    Collation = collationString;
                }
            }
        }
    }
}
