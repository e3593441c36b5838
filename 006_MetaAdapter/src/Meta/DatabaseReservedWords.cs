/*
 * The reserved words that Database.ReservedWords and BaseEngine check identifiers
 * against (upper case): the SQL standard's reserved words, for every engine, and for MySQL and
 * MariaDB also DatabaseUnsupportedWords.MySql.
 */
using System.Collections.Frozen;

namespace Meta;

public static class DatabaseReservedWords
{
    /// <summary>
    /// Entries are upper case and the set uses the default, case-sensitive string comparer, so an
    /// identifier has to be upper-cased before it is checked against it.
    /// </summary>
    private static readonly FrozenSet<string> Standard = new[]
    {
        "ADD", "ALL", "ALTER", "AND", "ANY", "AS", "ASC", "BETWEEN", "BY", "CASE", "CAST", "CHECK", "COLUMN", "CONSTRAINT",
        "CREATE", "CROSS", "CURRENT", "CURRENT_DATE", "CURRENT_TIME", "CURRENT_TIMESTAMP", "CURRENT_USER", "DEFAULT", "DELETE",
        "DESC", "DISTINCT", "DROP", "ELSE", "END", "EXCEPT", "EXISTS", "FALSE", "FETCH", "FOR", "FOREIGN", "FROM", "FULL",
        "GRANT", "GROUP", "HAVING", "IN", "INNER", "INSERT", "INTERSECT", "INTO", "IS", "JOIN", "LEFT", "LIKE", "NATURAL",
        "NOT", "NULL", "OF", "ON", "OR", "ORDER", "OUTER", "PRIMARY", "REFERENCES", "REVOKE", "RIGHT", "ROW", "ROWS", "SELECT",
        "SESSION_USER", "SET", "SOME", "TABLE", "THEN", "TO", "TRUE", "UNION", "UNIQUE", "UPDATE", "USER", "USING", "VALUES",
        "WHEN", "WHERE", "WITH"
    }.ToFrozenSet();

    /// <summary>
    /// Must stay below Standard: static fields initialise in textual order, so moving this above
    /// Standard would concatenate a set that is still null. Words that appear in both lists
    /// collapse into one entry in ToFrozenSet.
    /// </summary>
    private static readonly FrozenSet<string> MySql =
        Standard.Concat(DatabaseUnsupportedWords.MySql.Select(a => a.ToUpperInvariant())).ToFrozenSet();

    /// <summary>
    /// Only MySQL and MariaDB get the larger set; any other value, including an engine not named
    /// here, gets Standard.
    /// </summary>
    public static FrozenSet<string> Get(EngineType engineType) =>
        engineType is EngineType.MySQL or EngineType.MariaDB ? MySql : Standard;
}
