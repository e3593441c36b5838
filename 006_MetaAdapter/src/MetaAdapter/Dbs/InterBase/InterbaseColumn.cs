/*
 * Builds the column fragment of InterBase/Firebird DDL for one table column. A computed column
 * returns right away as "name COMPUTED BY expression", with no type, charset, default or NOT NULL.
 * Any other column gets, in this fixed order, the expanded name and type, then the character set,
 * array bounds, default clause and NOT NULL. Ddl reads the array bounds from the overridden
 * arrayStr property.
 */
namespace MetaAdapter.Dbs.InterBase;

using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Model;

public class InterbaseColumn(string colName, IEngine engine) : TableColumn(colName, engine)
{
    /// <summary>The NOT NULL clause, with the blank that separates it from the part before.</summary>
    const string paddedNotNull = " NOT NULL";

    public override string Ddl(IDatabase db, bool transformDefault)
    {
        if (!string.IsNullOrEmpty(ComputeExpression)) {
            return $"{db.Expanded(Name)} COMPUTED BY {ComputeExpression}";
        }

        var ddl = new StringBuilder();
        ddl.Append($"{db.Expanded(Name)} {DataType}");

        // Character set for text, versioning, memo and char types.
        if (DataType.Charset != null) {
            ddl.Append($" CHARACTER SET {DataType.Charset.ToUpperInvariant()}");
        }

        // Arrays
        ddl.Append(arrayStr);

        // Default value
        if (HasDefault(Engine, DataType.ColumnType)) {
            ddl.Append(DefaultClause(db, transformDefault));
        }

        // NOT NULL
        if (NotNull) {
            ddl.Append(paddedNotNull);
        }

        return ddl.ToString();
    }

    // Custom implementation of "arrayStr" as Firebird arrays are a bit different than
    // typical arrays in other databases.
    protected override string arrayStr {
        // Each dimension becomes "lower:upper", with dimensions separated by commas. For example,
        // bounds 1..10 and 0..3 give " [1:10, 0:3]". A column with no dimensions gives an empty
        // string, so Ddl appends nothing.
        get
        {
            var arrayDef = new StringBuilder();
            if (ColumnArray.Count > 0) {
                arrayDef.Append(" [");
                for (var i = 0; i < ColumnArray.Count; i++) {
                    if (i > 0) {
                        arrayDef.Append(", ");
                    }

                    arrayDef.Append($"{ColumnArray[i].LowerBound}:{ColumnArray[i].UpperBound}");
                }

                arrayDef.Append(']');
            }

            return arrayDef.ToString();
        }
    }
}
