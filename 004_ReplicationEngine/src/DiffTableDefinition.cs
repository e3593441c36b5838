/*
 * Holds the description of one diff table: how it is created, its source and target names, loader
 * columns, storage relation, schemas, aliases and column tuples. Values go through paired get and
 * set methods rather than properties. The copy constructor and PrintMembers each list every field
 * by hand, so any added field must be added to both.
 */
using System.Runtime.CompilerServices;
using System.Text;
using Meta;
using Meta.Loader;
using ReplicationEngine;

/// <summary>
/// Definition of a diff table: create type, source and target names, loader columns, storage, schemas and aliases.
/// </summary>
public sealed record DiffTableDefinition
{
    /// <summary>
    /// The record's generated equality compares these fields, so arrays compare by reference. Two
    /// definitions with equal but separate column arrays are not equal.
    /// </summary>
    private CreateTableType createType;
    private QualifiedName sourceName;
    private QualifiedName targetName;
    private LoaderColumnInfo[] loaderColumns;
    private RelationSpec storage;
    private string sourceSchema;
    private string targetSchema;
    private string sourceAlias;
    private string targetAlias;

    public DiffTableDefinition()
    {

    }
    /// <summary>
    /// Used by with-expressions. It copies references, so the copy shares the loaderColumns and
    /// ColumnTuples arrays with the original, and changing an element in one shows in the other.
    /// </summary>
    protected DiffTableDefinition(DiffTableDefinition original)
    {
        createType = original.createType;
        sourceName = original.sourceName;
        targetName = original.targetName;
        loaderColumns = original.loaderColumns;
        storage = original.storage;
        sourceSchema = original.sourceSchema;
        targetSchema = original.targetSchema;
        sourceAlias = original.sourceAlias;
        targetAlias = original.targetAlias;
        ColumnTuples = original.ColumnTuples;
    }

    public CreateTableType GetCreateType() => createType;

    public void SetCreateType(CreateTableType value) => createType = value;

    public QualifiedName GetSourceName() => sourceName;

    public void SetSourceName(QualifiedName value) => sourceName = value;

    public QualifiedName GetTargetName() => targetName;

    public void SetTargetName(QualifiedName value) => targetName = value;

    public LoaderColumnInfo[] GetLoaderColumns() => loaderColumns;

    public void SetLoaderColumns(LoaderColumnInfo[] value) => loaderColumns = value;

    public RelationSpec GetStorage() => storage;

    public void SetStorage(RelationSpec value) => storage = value;

    public string GetSourceSchema() => sourceSchema;

    public void SetSourceSchema(string value) => sourceSchema = value;

    public string GetTargetSchema() => targetSchema;

    public void SetTargetSchema(string value) => targetSchema = value;

    public string GetSourceAlias() => sourceAlias;

    public void SetSourceAlias(string value) => sourceAlias = value;

    public string GetTargetAlias() => targetAlias;

    public void SetTargetAlias(string value) => targetAlias = value;

    /// <summary>
    /// Init-only, so unlike the other values it can be set only in an initializer or a
    /// with-expression.
    /// </summary>
    public (string name, string type, string name_alt, string type_alt)[] ColumnTuples { get; init; }

    /// <summary>
    /// Backs the record's ToString. Arrays are appended as objects, so they print as their type
    /// name rather than as their elements.
    /// </summary>
    private bool PrintMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack if printing
        // nests too deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append("CreateType = ");
        builder.Append(GetCreateType().ToString());
        builder.Append(", InputTableName = ");
        builder.Append(GetSourceName());
        builder.Append(", OutputTableName = ");
        builder.Append(GetTargetName());
        builder.Append(", LoaderColumnInfo = ");
        builder.Append(GetLoaderColumns());
        builder.Append(", Destination = ");
        builder.Append(GetStorage());
        builder.Append(", FilterExpression = ");
        builder.Append(GetSourceSchema());
        builder.Append(", RealTableName = ");
        builder.Append(GetTargetSchema());
        builder.Append(", RealSchemaName = ");
        builder.Append(GetSourceAlias());
        builder.Append(", RealDatabaseName = ");
        builder.Append(GetTargetAlias());
        builder.Append(", ColumnTuples = ");
        builder.Append(ColumnTuples);
        return true;
    }
}
