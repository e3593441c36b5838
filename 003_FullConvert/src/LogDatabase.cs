/*
 * Keeps a history of recent items in a SQLite file in the app directory, through one connection
 * shared by all callers. The static constructor connects, ensures the table exists, then imports
 * an older XML list and deletes that file, so the import happens once. GetEntries turns rows into
 * HistoryEntry objects and recovers from read failures by resetting the table. AddEntry runs
 * DeleteEntry's statement for the name before inserting a fresh row.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Sqlite;
using Util;
using Util.Extensions;
using Util.Helpers;

public static class LogDatabase
{
    /// <summary>
    /// Opened once in the static constructor; if that constructor throws, every later use of
    /// LogDatabase throws TypeInitializationException.
    /// </summary>
    private static readonly SqliteDatabase database;

    static LogDatabase()
    {
        var path = Path.Combine(FileHelper.AppDir, StringResources.GetString(-1029265278));
        database = new SqliteDatabase(new ConnInfo
        {
            Type = EngineType.SQLite,
            Database = path
        });
        // Order matters: the connection must be open before the table is ensured, and the table
        // must exist before imported rows are inserted.
        GetDatabase().Connect();
        EnsureTable();
        ImportLegacyHistory();
    }

    public static SqliteDatabase GetDatabase()
    {
        return database;
    }

    private static void EnsureTable()
    {
        GetDatabase().ExecuteSql(StringResources.GetString(-1029265236));
    }

    private static void ImportLegacyHistory()
    {
        var text = Path.Combine(FileHelper.AppDir, StringResources.GetString(-1029264632));
        if (!File.Exists(text))
        {
            return;
        }

        var xmlDocument = new XmlDocument();
        xmlDocument.Load(text);
        // Reads the first child of the document's second top-level node; if that chain is missing,
        // nothing is imported but the file is still deleted.
        var xmlNode = xmlDocument.FirstChild?.NextSibling?.FirstChild;
        if (xmlNode != null)
        {
            // Keeps only children whose names start with the resource prefix, takes their inner
            // text, and keeps at most the first 10 in document order.
            string[] array = xmlNode.ChildNodes.Cast<XmlNode>().Where(node => node.Name.StartsWith(StringResources.GetString(-1029265265))).Select(node => node.InnerText).Take(10).ToArray();
            foreach (var value in array)
            {
                // Imported rows get the current time and an empty type and description, through
                // the same statement InsertEntry uses.
                CommandParameter[] command = new CommandParameter[4]
                {
                    new CommandParameter(StringResources.GetString(-1029264583), DateTime.Now, ColumnType.DATETIME),
                    new CommandParameter(StringResources.GetString(-1029264599), value, ColumnType.NVARCHAR),
                    new CommandParameter(StringResources.GetString(-1029264551), string.Empty, ColumnType.NVARCHAR),
                    new CommandParameter(StringResources.GetString(-1029264563), string.Empty, ColumnType.NVARCHAR)
                };
                GetDatabase().ExecuteSql(StringResources.GetString(-1029264514), command);
            }
        }

        // Reached only when loading succeeded, so a malformed file stays in place and the
        // constructor fails.
        File.Delete(text);
    }

    public static HistoryEntry[] GetEntries()
    {
        var list = new List<HistoryEntry>();
        try
        {
            // The reader is disposed at the end of the try block by the using declaration.
            using var reader = GetDatabase().GetReader(StringResources.GetString(-1029264437));
            while (reader.Read())
            {
                var entry = new HistoryEntry(reader[StringResources.GetString(-1029261804)].ToString(), reader[StringResources.GetString(-1029264837)].ToString(), reader[StringResources.GetString(-1029264852)].ToString(), reader[StringResources.GetString(-1029264802)].ToDateTime());
                list.Add(entry);
            }
        }
        catch (Exception ex)
        {
            // Any read failure is logged, a reset statement runs, the table is ensured again, and
            // an empty array is returned instead of throwing; rows already read are discarded.
            Util.Helper.DebugLog(ex, null, StringResources.GetString(-1029264817));
            GetDatabase().ExecuteSql(StringResources.GetString(-1029264774));
            EnsureTable();
            return Array.Empty<HistoryEntry>();
        }

        return list.ToArray();
    }

    public static void AddEntry(string a, string b, string c)
    {
        // The name is embedded in the SQL text with single quotes doubled, so it's becomes it''s;
        // a null name adds nothing.
        GetDatabase().ExecuteSql(StringResources.GetString(-1029264739) + a?.Replace("'", "''") + StringResources.GetString(-1029243040));
        InsertEntry(new HistoryEntry(a, b, c, DateTime.Now));
    }

    public static void InsertEntry(HistoryEntry a)
    {
        // The timestamp comes from GetTimestamp(); the other three values map to text columns.
        CommandParameter[] command = new CommandParameter[4]
        {
            new CommandParameter(StringResources.GetString(-1029264583), a.GetTimestamp(), ColumnType.DATETIME),
            new CommandParameter(StringResources.GetString(-1029264599), a.Name, ColumnType.NVARCHAR),
            new CommandParameter(StringResources.GetString(-1029264551), a.Type, ColumnType.NVARCHAR),
            new CommandParameter(StringResources.GetString(-1029264563), a.Description, ColumnType.NVARCHAR)
        };

        GetDatabase().ExecuteSql(StringResources.GetString(-1029264514), command);
    }

    public static void DeleteEntry(string a)
    {
        GetDatabase().ExecuteSql(StringResources.GetString(-1029264739) + a?.Replace("'", "''") + StringResources.GetString(-1029243040));
    }
}
