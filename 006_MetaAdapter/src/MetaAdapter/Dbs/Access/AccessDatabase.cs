/*
 * Windows-only Access database reached through OleDb. It registers its database and column
 * factories and opens the file named in Info.Database. It also derives a version string from the
 * file-name suffix, which later decides how DATETIME columns are typed. Parameters are given
 * explicit sizes, and numeric ones get scale and precision taken from their values.
 */
using System.Collections.Frozen;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Globalization;
using System.Runtime.Versioning;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.OleDb;
using Util.Extensions;

namespace MetaAdapter.Dbs.Access;

[SupportedOSPlatform("Windows")]
public class AccessDatabase : OleDbDatabase, IDatabaseList
{
    /// <summary>
    /// OleDb parameter types whose scale and precision GetParameter computes from the value.
    /// </summary>
    private static readonly FrozenSet<OleDbType> floatTypes = FrozenSet.ToFrozenSet([
        OleDbType.Single, OleDbType.Double, OleDbType.Currency, OleDbType.Decimal
    ]);

    public AccessDatabase(Server parentServer, string name) : base(parentServer, name)
    {
    }

    public AccessDatabase(ConnInfo info) : this(new AccessServer(info), info.Database)
    {
        Info = info;
    }

    /// <summary>
    /// Called by reflection from MetaAdapter.Creator's static constructor, so it must stay public,
    /// static and parameterless.
    /// </summary>
    public static void Creator()
    {
        IDatabase.creators[EngineType.Access] = a => new AccessDatabase(a);
        TableColumn.Creator[EngineType.Access] = (a, b) => new AccessColumn(b, a);
    }

    public override void Connect()
    {
        ParentServer.Connection.UseDatabase(Info.Database);
        NativeConnection.Open();
        // A path ending in the resolved suffix gets one version string and any other path gets
        // another. AdditionalColumnProcessing compares against the first.
        ParentServer.Version = Info.Database.EndsWithSimple(StringResolver.GetString(1332243397)) ? StringResolver.GetString(1332267435) : StringResolver.GetString(1332243418);
    }

    /// <summary>
    /// Always completes with an empty array.
    /// </summary>
    public Task<string[]> GetDatabaseList()
    {
        return Array.Empty<string>().ToTask();
    }

    public IDatabaseList GetDatabase(ConnInfo connInfo)
    {
        return new AccessDatabase(connInfo);
    }

    public Task<bool> DatabaseExists() => File.Exists(Info.Database).ToTask();

    public override Table NewTable(QualifiedName name)
    {
        return new AccessTable(name, this);
    }

    protected override void AdditionalColumnProcessing(TableColumn column)
    {
        ColumnDataType colDataType = column.DataType;
        // In the version chosen in Connect, DATETIME columns are retyped as DATETIME2_mssql, which
        // AccessColumn.Ddl maps to its own type string.
        if(colDataType.ColumnType == ColumnType.DATETIME && Version == StringResolver.GetString(1332267435))
        {
          colDataType.ColumnType = ColumnType.DATETIME2_mssql;
        }

    }

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
    {
        return new OleDbCommandBuilder((OleDbDataAdapter)adapter);
    }

    public override DbCommand GetCommand(string sql, int timeout = 30)
    {
        return new OleDbCommand(sql, NativeConnection)
        {
            CommandTimeout = timeout
        };
    }

    public override DbParameter GetParameter(CommandParameter parameter)
    {
        OleDbParameter p = (OleDbParameter)base.GetParameter(parameter);

        object o = parameter.Value;

        // Size is the string's character count or the array's byte count; for example, "abc" gives
        // 3.
        if(o is string s)
        {
          p.Size = s.Length;
        }
        else if(o is byte[] bytes)
        {
          p.Size = bytes.Length;
        }

        // A zero size, from an empty value or a type that set none, becomes int.MaxValue.
        if(p.Size == 0)
        {
          p.Size = int.MaxValue;
        }

        // Convert.ToDecimal throws for values outside the decimal range. Scale comes from bits
        // 16–23 of the decimal flags, and the byte cast drops the sign bit.
        if(floatTypes.Contains(p.OleDbType) && o is not (DBNull or null))
        {
          decimal d = Convert.ToDecimal(o);
          p.Scale = (byte)(decimal.GetBits(d)[3] >> 16);

          // Precision is the length of the absolute value's invariant text, less one for the
          // decimal point when there is a scale. For 12.345 the scale is 3 and "12.345" is 6
          // characters, giving precision 5.
          int length = Math.Abs(d).ToString(CultureInfo.InvariantCulture).Length;
          length = p.Scale > 0
              ? length - 1
              : length;
          p.Precision = (byte)length;
        }

        return p;
    }

    public override int ExecuteSql(string sqlCommand, int timeout = 30)
    {
        using OleDbCommand command = new OleDbCommand(sqlCommand)
        {
            Connection = NativeConnection,
            CommandTimeout = timeout
        };
        return command.ExecuteNonQuery();
    }

    /// <summary>
    /// Only the file name, without its directory.
    /// </summary>
    public override string BasicDescription => Path.GetFileName(Info.Database);

    public override DbDataAdapter GetAdapter(string sql)
    {
        return new OleDbDataAdapter(sql, NativeConnection);
    }

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
    {
        // Always single-row variable binding, whatever the column types.
        return LoadMode.SingleRowVarBinding;
    }
}
