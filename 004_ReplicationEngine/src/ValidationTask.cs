/*
 * Holds the validation state of one table. The table name and validation settings are fixed at
 * construction, while the enabled flag and the row, byte and duration totals change later through
 * getter and setter pairs.
 */
using Meta;
using ReplicationEngine.Options;

/// <summary>
///     テーブルごとのデータ検証の設定と集計値を保持します。
/// </summary>
public sealed class ValidationTask(QualifiedName tableName, bool enabled, DataValidation validation)
{
    private readonly DataValidation validation = validation;
    private readonly QualifiedName tableName = tableName;
    private bool enabled = enabled;
    private long rowCount;
    private long byteCount;
    /// <summary>
    /// Stored as given by callers; nothing here converts or checks the units of these totals.
    /// </summary>
    private long duration;

    public DataValidation GetValidation() => validation;

    public QualifiedName GetTableName() => tableName;

    public bool IsEnabled() => enabled;

    public void SetEnabled(bool value) => enabled = value;

    public long GetRowCount() => rowCount;

    public void SetRowCount(long value) => rowCount = value;

    public long GetByteCount() => byteCount;

    public void SetByteCount(long value) => byteCount = value;

    public long GetDuration() => duration;

    public void SetDuration(long value) => duration = value;
}
