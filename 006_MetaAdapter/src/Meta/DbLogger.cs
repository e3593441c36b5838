/*
 * Forwards SQL text, SQL errors and trace messages for one database to callbacks supplied in
 * Start. Any exception a callback throws is swallowed, so logging never interrupts the caller.
 * Suspend turns SQL logging off for as long as the returned handle is not disposed.
 */
using System;
using Util.Extensions;

namespace Meta
{
    public partial class DbLogger
    {
        string dbName;
        bool enabled = true;

        Action<string> logSql;
        Action<(string, string)> logSqlError;
        Action<(string, string)> logTrace;

        public DbLogger()
        {
        }

        public bool IsEnabled { get => enabled; set => enabled = value; }

        /// <summary>
        /// Must run before anything is logged, because until then the callbacks are null and every
        /// Log call does nothing. Calling it also re-enables logging.
        /// </summary>
        public void Start(string dbNameIn, Action<(string, string)> logTraceIn, Action<string> logSqlIn, Action<(string, string)> logSqlErrorIn)
        {
            dbName = dbNameIn;

            logTrace = logTraceIn;
            logSql = logSqlIn;
            logSqlError = logSqlErrorIn;

            IsEnabled = true;
        }

        /// <summary>
        /// SQL is logged only while logging is enabled and only when the text has content, as
        /// judged by HasContent.
        /// </summary>
        bool canLog([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] string? a) => IsEnabled && a.HasContent();

        public void LogSql(string sql)
        {
            try
            {
                Remember(sql);
                if (canLog(sql))
                    logSql?.Invoke(sql);
            }
            catch
            {
            }
        }

        public void LogSqlError(string sql, Exception exception)
        {
            // A null exception is passed on as a null message.
            LogSqlError(sql, exception?.ToReport());
        }

        public void LogSqlError(string sql, string errorMessage)
        {
            try
            {
                if (canLog(sql))
                    logSqlError?.Invoke((sql, errorMessage));
            }
            catch
            {
            }
        }

        /// <summary>
        /// Unlike the SQL methods, traces ignore IsEnabled and empty text, and they are sent
        /// together with the database name given to Start.
        /// </summary>
        public void LogTrace(string message)
        {
            try
            {
                logTrace?.Invoke((message, dbName));
            }
            catch
            {
            }
        }

        public IDisposable Suspend()
        {
            return new DbLoggerSusspend(this);
        }

        public sealed class DbLoggerSusspend : IDisposable
        {
            public DbLoggerSusspend(DbLogger dbLogger)
            {
                this.DbLogger = dbLogger;
                dbLogger.IsEnabled = false;
            }


            public DbLogger DbLogger { get; set; }

            public void Dispose()
            {
                // Sets IsEnabled back to true regardless of its value when the handle was created.
                this.DbLogger.IsEnabled = true;
            }
        }
    }
}
