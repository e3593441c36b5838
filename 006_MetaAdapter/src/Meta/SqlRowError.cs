/*
 * The report of a failed SQL statement that Database.FixConnection raises through
 * its server: the error, the statement, the last statements the logger saw (DbLogger.PreviousEntries)
 * and the parameters. Whoever listens to Server.SqlRowError hears it.
 */
namespace Meta
{
    public enum DmlType { Unknown, Insert, Update, Delete, Select, Ddl }

    public sealed record SqlRowErrorEventArgs(
        Exception? Exception, string? Sql, long Row, string[] PreviousEntries, int EntryCount, DmlType? DmlType,
        string DmlText, bool Narrow, Model.CommandParameter[] Parameters);

    public abstract partial class Server
    {
        public event EventHandler<SqlRowErrorEventArgs>? SqlRowError;

        public void FireSqlRowErrorEvent(Exception? exception, string? sql, long row, IEnumerable<string> previousEntries, int entryCount,
            DmlType? dmlType, string dmlText, bool narrow, params Model.CommandParameter[] parameters) =>
            SqlRowError?.Invoke(this, new SqlRowErrorEventArgs(exception, sql, row, [.. previousEntries], entryCount, dmlType, dmlText, narrow, parameters));
    }

    public partial class DbLogger
    {
        private const int PreviousEntryCount = 10;
        private readonly Queue<string> previousEntries = new();

        /// <summary>The last statements handed to LogSql, oldest first.</summary>
        public IEnumerable<string> PreviousEntries
        {
            get { lock (previousEntries) return previousEntries.ToArray(); }
        }

        private void Remember(string sql)
        {
            if (string.IsNullOrEmpty(sql)) return;
            lock (previousEntries)
            {
                previousEntries.Enqueue(sql);
                while (previousEntries.Count > PreviousEntryCount) previousEntries.Dequeue();
            }
        }
    }
}
