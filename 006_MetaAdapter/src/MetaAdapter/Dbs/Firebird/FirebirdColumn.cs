/*
 * Builds Firebird column DDL text. A computed column yields only its name and expression. Any
 * other column gets name and data type, then an optional charset, array dimensions, a default when
 * HasDefault allows it for the engine and type, and the not-null text, in that order.
 */
namespace MetaAdapter.Dbs.Firebird;

using Meta.Model;
using Meta.Interfaces;
using System;
using System.Text;

public class FirebirdColumn : TableColumn
{
    public FirebirdColumn(string colName, IEngine engine) : base(colName, engine) { }

    public override string Ddl(IDatabase db, bool transformDefault)
    {
        if (!string.IsNullOrEmpty(this.ComputeExpression))
            return StringResolver.GetString(1332330378)+db.Expanded(this.Name)+StringResolver.GetString(1332227947)+this.ComputeExpression;
        var sb = new StringBuilder();
        sb.Append($"{StringResolver.GetString(1332330378)}{db.Expanded(this.Name)}{StringResolver.GetString(1332331628)}{this.DataType}");
        if (this.DataType.Charset != null)
            sb.Append($"{StringResolver.GetString(1332246087)}{this.DataType.Charset.ToUpperInvariant()}");
        // Array dimensions follow the type and charset and come before the default clause.
        sb.Append(this.arrayStr);
        if (HasDefault(this.Engine, this.DataType.ColumnType))
            sb.Append(this.DefaultClause(db, transformDefault));
        if (this.NotNull)
            sb.Append(StringResolver.GetString(1332257752));
        return sb.ToString();
    }

    /// <summary>
    /// Empty when the column has no dimensions. Otherwise each dimension contributes one lower and
    /// upper bound pair, with a separator between pairs and ']' at the end, so two dimensions give
    /// two pairs.
    /// </summary>
    protected override string arrayStr
    {
        get
        {
            var sb = new StringBuilder();
            if (this.ColumnArray.Count <= 0)
                return sb.ToString();
            sb.Append(StringResolver.GetString(1332226801));
            for (var i = 0; i < this.ColumnArray.Count; i++)
            {
                if (i > 0)
                    sb.Append(StringResolver.GetString(1332343630));
                sb.Append($"{this.ColumnArray[i].LowerBound}{StringResolver.GetString(1332330462)}{this.ColumnArray[i].UpperBound}");
            }
            sb.Append(']');
            return sb.ToString();
        }
    }
}
