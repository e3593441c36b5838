/*
 * Adapts the ODBC database model to FileMaker. It registers factories so the FileMaker engine type
 * yields this database and its column class, wraps ODBC readers in a pipeline reader and ignores
 * one recognised disconnect error. Table columns are read by running a query on the table and
 * inspecting the result's field metadata. Type names are lowercased, a few are mapped to fixed
 * types, and the rest are parsed by the column.
 */
using Meta.Interfaces;

namespace MetaAdapter.Dbs.FileMaker;

using Meta.Model;
using Meta;
using System.Data;
using System.Text;
using MetaAdapter.Dbs.Odbc;
using System;
using Util;
using System.Data.Odbc;
using System.Runtime.CompilerServices;
using System.Collections.Generic;

public class FileMakerDatabase : OdbcDatabase
{
    public FileMakerDatabase(Server parentServer, string name) : base(parentServer, name) { }

    /// <summary>
    /// The connection info is kept after the base constructor has built the server.
    /// </summary>
    public FileMakerDatabase(ConnInfo info) : this(new FileMakerServer(info), info.Database)
    {
        this.Info = info;
    }

    /// <summary>
    /// Must run before the FileMaker engine type is used to create databases or columns.
    /// </summary>
    public static void Creator()
    {
        IDatabase.creators[EngineType.FileMaker]   = a => new FileMakerDatabase(a);
        TableColumn.Creator[EngineType.FileMaker]  = (a, b) => new FileMakerColumn(b, a);
    }

    /// <summary>
    /// A null name is never expanded. Otherwise a name is expanded unless it both starts with the
    /// opening delimiter and ends with the closing one, so a name with only the opening delimiter
    /// is expanded again.
    /// </summary>
    protected override bool ShouldExpand(string name) => name != null &&
                                                         (!name.StartsWith(this.Engine.OpeningDelimiter) ||
                                                          !name.EndsWith(this.Engine.ClosingDelimiter));

    /// <summary>
    /// Binary and blob columns have the base expression wrapped between two resolved strings; other
    /// types return it unchanged.
    /// </summary>
    public override string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType,
        bool targetNotNull, bool collate = false)
    {
        var expr    = base.SqlExpressionColumnStringContent(columnName, columnDataType, targetNotNull, collate);
        return columnDataType.ColumnType is ColumnType.BINARY or ColumnType.BLOB
            ? StringResolver.GetString(1332227667)+expr+StringResolver.GetString(1332227680)
            : expr;
    }

    /// <summary>
    /// The base reader is cast to OdbcDataReader and wrapped in OdbcPipelineReader.
    /// </summary>
    public override IDataReader GetReader(string sql, int timeout = 30, params ReadOnlySpan<CommandParameter> parameters) =>
        new OdbcPipelineReader(base.GetReader(sql, timeout, parameters) as OdbcDataReader);

    /// <summary>
    /// An exception whose message contains one resolved text is ignored; any other is rethrown with
    /// its stack preserved.
    /// </summary>
    public override void Disconnect()
    {
        try                               { base.Disconnect(); }
        catch (Exception e)
        {
            if (e.Message.Contains(StringResolver.GetString(1332227697)))
                return;
            throw;
        }
    }

    public override Table NewTable(QualifiedName name) => new FileMakerTable(name, this);

    /// <summary>
    /// The columns are cleared only after GetFields succeeds, so a failing query leaves the table's
    /// existing columns in place. Every column is marked nullable and non-incrementing.
    /// </summary>
    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        try
        {
            var fields = this.GetFields(table.Name.Name);
            table.ClearColumns();
            foreach (var f in fields)
            {
                var col = table.AddColumn(f.GetName2());
                col.NotNull = false;
                col.Incrementing = false;
                var dt = col.DataType;
                // The type name is lowercased once before it is compared with each fixed name; a
                // name that matches none goes to ParseTypeName.
                var typeName = f.GetTypeName().ToLowerInvariant();
                if (typeName == StringResolver.GetString(1332275518))
                {
                    dt.ColumnType = ColumnType.DOUBLE;
                    continue;
                }
                if (typeName == StringResolver.GetString(1332344403))
                {
                    dt.ColumnType = ColumnType.BLOB;
                    continue;
                }
                if (typeName == StringResolver.GetString(1332276831))
                {
                    dt.ColumnType = ColumnType.NTEXT;
                    continue;
                }
                if (typeName == StringResolver.GetString(1332275612))
                {
                    dt.ColumnType = ColumnType.DATETIME;
                    continue;
                }
                if (typeName == StringResolver.GetString(1332275706))
                {
                    dt.ColumnType = ColumnType.DATE;
                    continue;
                }
                if (typeName == StringResolver.GetString(1332275687))
                {
                    dt.ColumnType = ColumnType.TIME;
                    continue;
                }
                col.ParseTypeName(typeName);
            }
        }
        catch (Exception e)
        {
            // The failure is logged with the table name, then rethrown to the caller.
            Util.Helper.DebugLog(StringResolver.GetString(1332227628)+table.Name, e, null, StringResolver.GetString(1332242796));
            throw;
        }
    }

    /// <summary>
    /// The table name is placed between two resolved strings to form the query. Only the result's
    /// column names and type names are taken, and no rows are read.
    /// </summary>
    private IEnumerable<ColumnInfo2> GetFields(string a)
    {
        var fields = new List<ColumnInfo2>();
        using var cmd = new OdbcCommand(StringResolver.GetString(1332227801)+a+StringResolver.GetString(1332227815), this.NativeConnection);
        using var reader = cmd.ExecuteReader();
        for (var i = 0; i < reader.FieldCount; i++)
        {
            var dt = reader.GetDataTypeName(i);
            var n = reader.GetName(i);
            var field = new ColumnInfo2();
            field.SetName(n);
            field.SetTypeName(dt);
            fields.Add(field);
        }
        return fields;
    }

    /// <summary>
    /// Holds one field's name and driver type name between the query and the column mapping.
    /// </summary>
    private sealed class ColumnInfo2
    {
        private string name;
        private string typeName;

        public string GetName2() { return this.name; }

        public void SetName(string a) { this.name = a; }

        public string GetTypeName() { return this.typeName; }

        public void SetTypeName(string a) { this.typeName = a; }
    }
}
