/*
 * Represents one InterBase/Firebird database. Creator registers the factories that map the
 * Interbase engine type to this class and to InterbaseColumn. Connect selects the database, opens
 * it and records the server version, which later decides how comment SQL is written. TypeToName
 * turns system field type codes into SQL type names. CreateFunctionsList reads UDF metadata rows,
 * one per parameter, and groups them by function name into functions whose DDL is built once their
 * parameters are complete.
 */
namespace MetaAdapter.Dbs.InterBase;

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;

/// <summary>
///     Represents an InterBase/Firebird database and encapsulates the database level operations and schema information.
/// </summary>
public class InterbaseDatabase : BaseIbProviderDatabase
{
    public InterbaseDatabase(Server parentServer, string name) : base(parentServer, name)
    {
    }

    public InterbaseDatabase(ConnInfo info) : this(new InterbaseServer(info), info.Database)
    {
        Info = info;
    }

    /// <summary>
    /// Columns of these types make OptimalLoadMode choose variable binding.
    /// </summary>
    private static readonly ColumnType[] VaryingTypes =
    {
        ColumnType.BLOB,
        ColumnType.TEXT
    };

    /// <summary>
    /// Must run before the factories are used; running it again overwrites the same two entries.
    /// </summary>
    public static void Creator()
    {
        IDatabase.creators[EngineType.Interbase] = info => new InterbaseDatabase(info);
        TableColumn.Creator[EngineType.Interbase] = (eng, name) => new InterbaseColumn(name, eng);
    }

    public override IDatabaseList GetDatabase(ConnInfo connInfo)
    {
        return new InterbaseDatabase(connInfo);
    }

    public override void Connect()
    {
        // The database must be selected before Open, and ServerVersion is read only after Open
        // succeeds.
        ParentServer.Connection.UseDatabase(Name.Name);
        NativeConnection.Open();
        ParentServer.Version = NativeConnection.ServerVersion;
    }

    public override Table NewTable(QualifiedName name)
    {
        return new InterbaseTable(name, this);
    }

    protected override string TypeToName(short fieldType, int dialect, long? subType)
    {
        // For example, 37 gives VARCHAR. Code 261 with subType 1 gives TEXT, while subType 5 or
        // null gives "BLOB SUB_TYPE *". Codes 11 and 27 both give DOUBLE PRECISION. Any unlisted
        // code throws ArgumentException.
        return fieldType switch {
            7 => "SMALLINT",
            8 => "INTEGER",
            9 => "QUAD",
            10 => "FLOAT",
            11 => "DOUBLE PRECISION",
            12 => "DATE",
            13 => "TIME",
            14 => "CHAR",
            16 => "INT64",
            17 => "BOOLEAN",
            27 => "DOUBLE PRECISION",
            35 => "TIMESTAMP",
            37 => "VARCHAR",
            40 => "CSTRING",
            261 => subType switch {
                0L => "BLOB",
                1L => "TEXT",
                _ => "BLOB SUB_TYPE *",
            },
            _ => throw new ArgumentException("Incorrect field type while creating DOMAIN/COLUMN")
        };
    }

    private void CreateFunctionsList()
    {
        // Clearing first makes every call rebuild the list from scratch.
        ClearFunctions();

        using (var rdrUDFMeta = GetReader(Sql.ListUDFs, 30)) {
            var rdrFieldNames = ReaderFieldNames(rdrUDFMeta);

            // One scratch column is reused for every row. GetColumnType overwrites its type, and
            // the values are read into the parameter before the next row.
            InterbaseColumn dataType = new("temp", Engine);
            // The counter is never reset, so parameter suffixes keep counting across functions:
            // the first function's parameters get _0 and _1, and the next function's start at _2.
            var paramCount = 0;

            Function previousFunction = null;
            while (rdrUDFMeta.Read()) {
                var functionName = Util.Helper.AsString(rdrUDFMeta["FUNCTION_NAME"]).Trim();
                var function = FindFunction(new QualifiedName(functionName));
                // A name not seen before means the previous function's parameters are complete, so
                // its DDL is built now.
                if (function == null) {
                    if (previousFunction != null) {
                        // It's null on the first iteration,
                        // If it's not null it's time to build the sql for the previous function, 
                        previousFunction.Definition = CreateFuncDdl(previousFunction);
                    }

                    function = AddFunction(new QualifiedName(functionName));
                    function.Mechanism = Convert.ToInt32(rdrUDFMeta["MECHANISM"]);
                    function.EntryPoint = Util.Helper.AsString(rdrUDFMeta["ENTRYPOINT"]).Trim();
                    function.ModuleName = Util.Helper.AsString(rdrUDFMeta["MODULE_NAME"]).Trim();
                }

                var parameter = function.AddParameter($"{functionName}_{paramCount}");
                GetColumnType(rdrUDFMeta, dataType, rdrFieldNames);
                parameter.Type = dataType.DataType.ColumnType;
                parameter.StrType = dataType.DataType.ToString();
                parameter.Precision = dataType.DataType.Precision;
                parameter.Scale = dataType.DataType.Scale;
                parameter.Charset = Util.Helper.AsString(rdrUDFMeta["CHARACTER_SET_NAME"]).Trim();
                // RETURN_ARGUMENT 0 marks a returned value. Otherwise only the parameter whose
                // FIELD_POSITION equals RETURN_ARGUMENT is flagged; with RETURN_ARGUMENT 2,
                // position 2 becomes true and position 1 keeps its default.
                if (Convert.ToInt32(rdrUDFMeta["RETURN_ARGUMENT"]) == 0) {
                    // RETURN_ARGUMENT == 0 implies a return value
                    parameter.ReturnParameter = false;
                }
                else if (Convert.ToInt32(rdrUDFMeta["FIELD_POSITION"]) == Convert.ToInt32(rdrUDFMeta["RETURN_ARGUMENT"])) {
                    // FIELD_POSITION == RETURN_ARGUMENT implies a return argument
                    parameter.ReturnParameter = true;
                }

                previousFunction = function;
                paramCount++;
            }

            // No later name change follows the last function, so its DDL is built here. An empty
            // result leaves this null and builds nothing.
            if (previousFunction != null) {
                // It's null on the first iteration,
                // If it's not null it's time to build the sql for the previous function, 
                previousFunction.Definition = CreateFuncDdl(previousFunction);
            }
        }
    }

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
    {
        // For example, INTEGER with TEXT gives SingleRowVarBinding, INTEGER with VARCHAR gives
        // SingleRowValues, and an empty list gives SingleRowValues.
        return dataTypes.Select(p => p.ColumnType).Intersect(VaryingTypes).Any() ? LoadMode.SingleRowVarBinding : LoadMode.SingleRowValues;
    }

    /// <summary>
    /// Uses the version recorded in Connect. Major version 14 or higher gets COMMENT ON statements;
    /// older servers get direct updates of rdb$description.
    /// </summary>
    protected bool IsCommentDdlSupported => ParentServer.MajorVersion >= 14;

    public override string TableCommentSql(QualifiedName tableName, string comment)
    {
        // The comment text is always escaped. The table name is placed as is inside the update's
        // string literal, but expanded in the COMMENT form.
        return IsCommentDdlSupported switch {
            false =>
                $"update rdb$relations set rdb$description = '{Escape(comment)}' where rdb$relation_name = '{tableName}'",
            true =>
                $"COMMENT ON TABLE {Expanded(tableName)} IS '{Escape(comment)}'"
        };
    }

    public override string ColumnCommentSql(QualifiedName tableName, string columnName, string comment)
    {
        // The column name goes in as given in both forms; only the table name is expanded.
        return IsCommentDdlSupported switch {
            false =>
                $"update rdb$relation_fields set rdb$description = '{Escape(comment)}' where rdb$relation_name = '{tableName}' and rdb$field_name = '{columnName}'",
            true =>
                $"COMMENT ON COLUMN {Expanded(tableName)}.{columnName} IS '{Escape(comment)}'"
        };
    }
}
