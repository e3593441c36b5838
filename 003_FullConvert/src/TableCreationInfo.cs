/*
 * Pairs a table's qualified name with its creation status and can be deconstructed into a tuple.
 * The name can be replaced later; the status is fixed once initialized.
 */
using Meta;
using ReplicationEngine;

/// <summary>
/// Holds the creation status of a database table.
/// </summary>
public sealed record TableCreationInfo
{
    /// <summary>
    /// As a record field, it takes part in equality and the hash code, so renaming changes both.
    /// </summary>
    private QualifiedName _tableName;

    public TableCreationInfo(QualifiedName tableName, TableCreationStatus status)
    {
        _tableName = tableName;
        Status = status;
    }

    public QualifiedName GetQualifiedName()
    {
        return _tableName;
    }

    public void SetQualifiedName(QualifiedName name)
    {
        _tableName = name;
    }

    public TableCreationStatus Status { get; init; }

    /// <summary>
    /// Get tuple
    /// </summary>
    public void Deconstruct(out QualifiedName name, out TableCreationStatus result)
    {
        name = GetQualifiedName();
        result = Status;
    }
}
