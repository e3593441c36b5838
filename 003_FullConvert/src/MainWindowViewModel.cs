/*
 * Runs a filtered statement on a relational database, connects source and target databases and
 * reports which of them failed, and defines TableMapping4 with value equality.
 * ConnectDatabasesAsync builds each database from its connection info and gives each SSH
 * connection a fresh local port. It attaches loggers that feed the context, starts all connection
 * attempts together, and reads their connected state only after all have finished. Verbose mode
 * leaves sources unconnected as dry runs, and skipped validation does the same for the target.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using MetaAdapter;
using Util;
using Util.Extensions;

public static class SqlExecution
{
    /// <summary>
    /// A non-relational database is skipped and still yields Success. Exceptions from
    /// ExecuteSqlAsync reach the caller.
    /// </summary>
    public static async Task<ResultTuple> ExecuteRelationalSqlAsync(DataContext context, CleanupInfo request, ExecutionOptions options)
    {
        IDatabase database = context.TargetDatabase;
        if (database.IsRelational)
        {
            var queryString = database.Expanded(request.GetTableName());
            // An empty filter gives a null clause, which concatenates as empty text, so the
            // statement then has no filter. A filter such as "id > 5" follows the resource prefix.
            var whereClause = request.Condition.HasContent() ? StringResources.GetString(-1029296765) + request.Condition : null;
            var query = StringResources.GetString(-1029182952) + queryString + StringResources.GetString(-1029182592) + whereClause;
            await database.ExecuteSqlAsync(query, options.MaxRetries);
        }
        return ResultTuple.Success;
    }
}
/// <summary>
/// Pairs a source and a target table name with a label. Equality compares all three fields, and
/// Clone copies them into a new instance.
/// </summary>
public sealed class TableMapping4 : IEquatable<TableMapping4>
{
    private QualifiedName sourceName;
    private QualifiedName targetName;
    private string label;
    protected TableMapping4(TableMapping4 original)
    {
        sourceName = original.sourceName;
        targetName = original.targetName;
        label = original.label;
    }
    public TableMapping4()
    {
    }
    protected Type EqualityContract()
    {
        return typeof(TableMapping4);
    }
    public QualifiedName GetSourceName()
    {
        return sourceName;
    }
    public void SetSourceName(QualifiedName value)
    {
        sourceName = value;
    }
    public QualifiedName GetTargetName()
    {
        return targetName;
    }
    public void SetTargetName(QualifiedName value)
    {
        targetName = value;
    }
    public string GetLabel()
    {
        return label;
    }
    public void SetLabel(string value)
    {
        label = value;
    }
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(StringResources.GetString(-1029186165));
        builder.Append(StringResources.GetString(-1029270013));
        if (PrintMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }
    protected bool PrintMembers(StringBuilder builder)
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResources.GetString(-1029184177));
        builder.Append(GetSourceName());
        builder.Append(StringResources.GetString(-1029183766));
        builder.Append(GetTargetName());
        builder.Append(StringResources.GetString(-1029185523));
        builder.Append(GetLabel());
        return true;
    }
    public static bool operator !=(TableMapping4 left, TableMapping4 right)
    {
        return !(left == right);
    }
    public static bool operator ==(TableMapping4 left, TableMapping4 right)
    {
        return ReferenceEquals(left, right) || left is not null && left.Equals(right);
    }
    public override int GetHashCode()
    {
        return ((EqualityComparer<Type>.Default.GetHashCode(EqualityContract()) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(sourceName)) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(targetName)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(label);
    }
    public override bool Equals(object obj)
    {
        return Equals(obj as TableMapping4);
    }
    public bool Equals(TableMapping4 other)
    {
        return ReferenceEquals(this, other) || other is not null && EqualityContract() == other.EqualityContract() && EqualityComparer<QualifiedName>.Default.Equals(sourceName, other.sourceName) && EqualityComparer<QualifiedName>.Default.Equals(targetName, other.targetName) && EqualityComparer<string>.Default.Equals(label, other.label);
    }
    public TableMapping4 Clone()
    {
        return new TableMapping4(this);
    }
}
public static class DatabaseConnector2
{
    public static async Task<ResultTuple> ConnectDatabasesAsync(DataContext context, ConnectRequest connectionTargets, ExecutionOptions options)
    {
        var connectTasks = new List<Task<ResultTuple>>();
        // Falls back to 0 when context.CurrentItem is null. The same value is set on every source and on
        // the target.
        int commandTimeout = context.CurrentItem?.Context.MaxRetries ?? 0;
        context.SetLogStatements(!options.Verbose);
        context.SetValidate(!options.SkipValidation);
        var sources = new List<IDatabase>();
        // SourceAliases needs at least as many entries as SourceConnections, because alias i is read for source i.
        for (int i = 0; i < connectionTargets.SourceConnections.Length; i++)
        {
            IDatabase source = Creator.NewDatabase(WithFreeSshPort(connectionTargets.SourceConnections[i]));
            source.Name = source.Name.WithDatabaseAlias(connectionTargets.SourceAliases[i]);
            source.ParentServer.Connection.CommandTimeoutSeconds = commandTimeout;
            source.DryRun = options.Verbose;
            StartLogging(source, false, context);
            sources.Add(source);
            // In verbose mode the source is a dry run and no connection attempt is started for it.
            if (!options.Verbose)
            {
                connectTasks.Add(source.ConnectAsync());
            }
        }
        IDatabase target = Creator.NewDatabase(WithFreeSshPort(connectionTargets.TargetConnection));
        target.ParentServer.Connection.CommandTimeoutSeconds = commandTimeout;
        target.DryRun = options.SkipValidation;
        StartLogging(target, true, context);
        if (!options.SkipValidation)
        {
            connectTasks.Add(target.ConnectAsync());
        }
        // All attempts run at once. If any ConnectAsync throws, the await rethrows and context.SetConnections
        // is never reached.
        await Task.WhenAll(connectTasks);
        // Read only after every attempt has finished, so each flag reflects the final connected
        // state.
        sources.ForEach((IDatabase a) => a.ShouldFixConnection = a.Connected);
        target.ShouldFixConnection = target.Connected;
        context.SetConnections(sources, target);
        var message = new StringBuilder();
        if (!options.Verbose)
        {
            // Joins the aliases of the sources that did not connect; two failures give both
            // aliases with the separator between them. No failures give an empty string, and no
            // line is added.
            string failed = string.Join(StringResources.GetString(-1029244018), sources.Where((IDatabase a) => !a.Connected).Select((IDatabase a) => a.Name.AliasedName));
            if (failed.HasContent())
            {
                message.AppendLine(StringResources.GetString(-1029181190) + failed + StringResources.GetString(-1029181323));
            }
        }
        // Reported only when a target connection was attempted, so a skipped validation never adds
        // this line.
        if (!options.SkipValidation && !target.Connected)
        {
            message.AppendLine(StringResources.GetString(-1029181156));
        }
        return ResultTuple.FromMessage(message);
    }
    /// <summary>
    /// The with expression copies ConnInfo, so the caller's instance keeps its port. Each call asks
    /// for a free port separately.
    /// </summary>
    private static ConnInfo WithFreeSshPort(ConnInfo info)
    {
        if (info.UseSsh)
        {
            info = info with { SshLocalForwardingPort = Util.Helper.FreeTcpPort() };
        }
        return info;
    }
    private static void StartLogging(IDatabase database, bool isTarget, DataContext context)
    {
        // The target logs under a fixed resource label, and each source logs under its alias or
        // name. Pair entries go to context.LogTrace with the message wrapped around a shortened
        // context.GetId() value. Plain lines go to context.LogStatement with zero arguments, and updates go
        // to context.LogUpdate.
        database.Logger.Start(
            isTarget ? StringResources.GetString(-1029266640) : database.Name.AliasOrName,
            ((string, string) entry) => context.LogTrace(entry.Item1, StringResources.GetString(-1029181242) + entry.Item2 + StringResources.GetString(-1029262523) + Util.Helper.Shortened(context.GetId()) + StringResources.GetString(-1029243975)),
            (string line) => context.LogStatement(line, 0, 0),
            ((string, string) update) => context.LogUpdate(update.Item1, update.Item2));
    }
}
