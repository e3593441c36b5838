/*
 * One column's name paired with its captured value, which may be null.
 */
namespace Meta.Cdc.Event;

public sealed record ColumnData
(
    string ColumnName,
    object? Value
);
