/*
 * Pairs a command parameter's name and value with its column type.
 */
namespace Meta.Model;

public record CommandParameter(string Name, object Value, ColumnType Type);
