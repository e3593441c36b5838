/*
 * Describes a table-valued type by its qualified name, owning database and ordered columns, and
 * builds its CREATE TYPE ... AS TABLE script. Columns can be added through AddColumn or the public
 * list, and DDL walks the list each time it is read, so the script holds every column added so
 * far, in order.
 */
using Meta.Model;

namespace Meta;

/// <summary>
/// Represents a Collections::Generic.List of <see cref="TableColumn"/>s that are used as either a return type
/// from a function or the type of a parameter to a function.
/// </summary>
public class TableDataType
{
    private readonly QualifiedName nameVal;
    private readonly Database parentDbVal;
    public List<TableColumn> Columns = [];

    public TableDataType(string? schema, string name, Database parentDb)
    {
        nameVal = new QualifiedName(schema, name);
        parentDbVal = parentDb;
    }

    public QualifiedName Name
    {
        get { return nameVal; }
    }

    public Database ParentDatabase
    {
        get { return parentDbVal; }
    }

    /// <summary>
    /// Returns the same column, so a caller can add it and keep working with it in one expression.
    /// </summary>
    public TableColumn AddColumn(TableColumn column)
    {
        Columns.Add(column);
        return column;
    }

    public string DDL
    {
        get
        {
            var ddl = new System.Text.StringBuilder();

            ddl.Append($"CREATE TYPE {ParentDatabase.Expanded(Name)} AS TABLE ({System.Environment.NewLine}");

            // A comma goes before every column except the first, each on its own line: columns A
            // and B give "(", newline, "A,", newline, "B)". With no columns, the parentheses hold
            // only the newline.
            for (var i = 0; i < Columns.Count; i++)
            {
                if (i > 0)
                    ddl.AppendLine(",");
                ddl.Append(Columns[i].Ddl(ParentDatabase));
            }

            ddl.Append($"){ParentDatabase.Engine.StatementDelimiter}");

            return ddl.ToString();
        }
    }
}
