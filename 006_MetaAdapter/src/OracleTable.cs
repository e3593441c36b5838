/*
 * Makes an Oracle table create its own Oracle column type, built with the engine of the database
 * that owns the table.
 */
using MetaAdapter.Dbs.Oracle;
using Meta;
using System.Data.Common;
using System.Text.Json;
using System.Text.Json.Serialization;
using Meta.Model;
using System.Numerics;

internal sealed class OracleTable(QualifiedName name, OracleDatabase db) : Table(name, db)
{
    public override TableColumn AddColumn(string name) => AddColumn(new OracleColumn(name, ParentDatabase.Engine));
}
