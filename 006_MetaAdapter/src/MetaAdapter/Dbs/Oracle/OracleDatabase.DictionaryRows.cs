/*
 * Holds the SQL for listing tables and the row handlers that turn dictionary rows into model
 * entries. FetchTables chooses GetTablesSql or GetTablesSqlOld by server version. FetchAllIndexes
 * passes each row to AddIndexInfo, and FetchTriggers passes each row to AddTriggerRecord, which
 * also composes the trigger's CREATE text.
 */
using System.Data;
using Meta;
using Meta.Model;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Oracle;

public partial class OracleDatabase
{
    private bool IsUserSchema(string argValue)
    {
        // Compares with the connection user name ignoring case; double quotes are not stripped
        // here.
        return argValue.Equals(Info.Username, StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>
    /// MIN over comments with GROUP BY returns one row per table even when the comment join matches
    /// more than once. Table names containing $ or matching SYS_% are left out.
    /// </summary>
    private string GetTablesSql(bool includeViews)
    {
        if (!includeViews)
        {
            return $$"""
                     SELECT t.owner, t.table_name as table_name, MIN(c.comments) as comments
                     FROM all_tables t
                     LEfT JOIN all_tab_comments c ON c.owner = t.owner AND c.table_name = t.table_name
                     WHERE t.table_name not like '%$%' and t.table_name not like 'SYS\_%' escape '\' {{OwnerWhereFor("t.owner")}}
                     group by t.owner, t.table_name
                     ORDER BY t.table_name
                     """;
        }

        // With views, the table half also requires secondary = 'N', and the view half applies no
        // name filter. ORDER BY 2 sorts the combined rows by name.
        return $$"""
                 SELECT o.owner, o.table_name as table_name, MIN(c.comments) as comments
                 FROM all_tables o
                 LEfT JOIN all_tab_comments c ON c.owner = o.owner AND c.table_name = o.table_name
                 WHERE o.secondary = 'N' AND o.table_name not like '%$%' and o.table_name not like 'SYS\_%' escape '\' {{OwnerWhereFor("o.owner")}}
                 group by o.owner, o.table_name
                 UNION ALL
                 SELECT o.owner, o.view_name as table_name, MIN(c.comments) as comments
                 FROM all_views o
                 LEfT JOIN all_tab_comments c ON c.owner = o.owner AND c.table_name = o.view_name
                 WHERE 1=1 {{OwnerWhereFor("o.owner")}}
                 group by o.owner, o.view_name
                 ORDER BY 2
                 """;
    }

    /// <summary>
    /// Same column shape for major version 8 and below, written with (+) outer joins; this form has
    /// no SYS_% filter.
    /// </summary>
    private string GetTablesSqlOld(bool includeViews)
    {
        if (!includeViews)
        {
            return $"""
                    SELECT t.owner, t.table_name, MIN(c.comments) as comments
                    FROM all_tables t, all_tab_comments c
                    WHERE c.owner (+) = t.owner AND c.table_name (+) = t.table_name AND t.table_name NOT LIKE '%$%' {OwnerWhereFor("t.owner")}
                    GROUP BY t.owner, t.table_name
                    ORDER BY 1, 2
                    """;
        }

        return $"""
                SELECT t.owner, t.table_name, MIN(c.comments) as comments
                FROM all_tables t, all_tab_comments c
                WHERE c.owner (+) = t.owner AND c.table_name (+) = t.table_name AND t.table_name NOT LIKE '%$%' {OwnerWhereFor("t.owner")}
                GROUP BY t.owner, t.table_name
                UNION ALL
                SELECT t.owner, t.table_name, MIN(c.comments) as comments
                FROM (SELECT owner, view_name AS table_name FROM all_views) t, all_tab_comments c
                WHERE c.owner (+) = t.owner AND c.table_name (+) = t.table_name {OwnerWhereFor("t.owner")}
                GROUP BY t.owner, t.table_name
                ORDER BY 1, 2
                """;
    }

    private void AddIndexInfo(IDataRecord row)
    {
        string name = row["index_name"].ToString()!;
        string tableOwner = row["TABLE_OWNER"].ToString()!;
        string tableName = row["TABLE_NAME"].ToString()!;

        var index = new TableIndexInfo
        {
            IndexName = name,
            TableName = new(tableOwner, tableName),
        };

        IndexInfos.Add(index);
    }

    /// <summary>
    /// Rebuilds a definition from its parts: the timing parsed from trigger_type, the events split
    /// on " or " from triggering_event, FOR EACH ROW for row-level timings, and trigger_body
    /// appended after the header on a new line.
    /// </summary>
    private void AddTriggerRecord(IDataRecord row)
    {
        string owner = Util.Helper.AsString(row["OWNER"]);
        string triggerName = (string)row["trigger_name"];
        string tableOwner = (string)row["table_owner"];
        string tableName = (string)row["table_name"];
        // Any status other than ENABLED, including null, marks the trigger as disabled.
        bool isDisabled = !row["status"].ToNullableString().EqualsSimple("ENABLED");
        string triggerType = (string)row["trigger_type"];
        string triggeringEvent = (string)row["triggering_event"];
        string? body = row["trigger_body"].ToNullableString();

        var trigger = AddTrigger(new QualifiedName(owner, triggerName));
        trigger.TableName = new QualifiedName(tableOwner, tableName);
        trigger.IsDisabled = isDisabled;
        trigger.ParseTime(triggerType);
        ((ReadOnlySpan<string>)triggeringEvent.SplitSimple(" or ")).ForEach(trigger.EnableAction);

        string expandedName = trigger.Name.DoubleQuoteExpanded();
        string expandedTable = trigger.TableName.DoubleQuoteExpanded();
        string activation = SqlGenerator.FormatTriggerActivation(trigger.ActivatesOn);
        string? forEachRow = trigger.TriggerTime is TriggerTime.BeforeEachRow or TriggerTime.AfterEachRow
            ? " FOR EACH ROW"
            : null;

        string header = $"CREATE OR REPLACE TRIGGER {expandedName} {trigger.StrTime} {activation} ON {expandedTable}{forEachRow}";
        trigger.Definition = header + "\n" + body;
    }
}
