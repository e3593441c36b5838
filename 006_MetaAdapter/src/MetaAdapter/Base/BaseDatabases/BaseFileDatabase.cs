/*
 * Presents a storage location of data files as a non-relational database whose tables are files.
 * The constructor defaults the storage type to local and obtains storage through BaseCreator. It
 * then gives that storage the subclass's file extensions. Connect only checks that the storage
 * exists, and Disconnect clears the flag and disposes the storage. Table listing filters files by
 * extension, and table lookup matches file path as well as name.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Base.Model;
using Util.Extensions;
using Meta.FileStorage;
using System.Collections.Immutable;
using System.Data;
using System.Data.Common;
using Util;
using MetaAdapter.Base.Import;
using System.Linq;
using System;
using System.Collections.Generic;

namespace MetaAdapter.Base.BaseDatabases;

public abstract class BaseFileDatabase : Database
{
    private bool _connected;
    private readonly IStorage _storage;

    public abstract string Extension { get; }
    public abstract ImmutableArray<string> Extensions { get; }
    public abstract string GetTablePath(QualifiedName tableName);

    protected BaseFileDatabase(Server parentServer, string name)
        : base(parentServer, name)
    {
        Info = parentServer.Connection.ConnectionInfo;
        // This changes the shared connection info itself, so later users of it also see local
        // storage instead of Unset.
        if (Info.StorageConnInfo.StorageType == StorageType.Unset)
        {
            Info.StorageConnInfo.StorageType = StorageType.LocalStorage;
        }

        _storage = BaseCreator.CreateStorage(Info);
        // The abstract Extensions is read while the base constructor runs, before a subclass
        // constructor body executes. Overrides must not depend on state that constructor sets.
        Storage.Extensions = Extensions;
    }

    public override bool IsRelational => false;
    public override bool UsesFileStreaming => true;
    public override bool SupportsForeignKeys => false;

    public override void Connect()
    {
        // The connected state reflects only whether the storage existed at the moment of this
        // call.
        Connected__Set(Storage.Exists());
        if (!Connected)
            throw new Exception($"Database path not found on the filesystem. Provide a path that points to an existing '{Storage.StoragePath}'!");
    }

    private bool Connected__Get()
    {
        return _connected;
    }

    private void Connected__Set(bool value)
    {
        _connected = value;
    }

    public override bool Connected => Connected__Get();

    public override void Disconnect()
    {
        Connected__Set(false);
        Storage?.Dispose();
    }

    public override DbDataAdapter GetAdapter(string sql)
    {
        throw new NotImplementedException();
    }

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
    {
        throw new NotImplementedException();
    }

    public override DbCommand GetCommand(string sql, int timeout = 30)
    {
        throw new NotImplementedException();
    }

    public override DbParameter GetParameter(CommandParameter parameter)
    {
        throw new NotImplementedException();
    }

    public override bool UseParameterizedDml(ColumnType type)
    {
        return false;
    }

    protected override DbParameter GetParameter(string name, ParameterDirection parameterDirection, ColumnType dataType, int size)
    {
        throw new NotImplementedException();
    }

    public override void FetchTables(bool withSchema)
    {
        ClearTables();
        var temp = Storage.FilesGetFilteredByExtensions().Distinct().ToArray();
        foreach (var c in temp)
        {
            // The first entry with the same name and file path is looked up and added. Files that
            // share a name in different folders each become a table, and FindTable keeps an entry
            // from being added twice.
            var firstMatch = temp.FirstOrDefault(a => a.Name == c.Name && a.FilePath == c.FilePath);
            if (FindTable(firstMatch) is null)
            {
                AddTable(firstMatch);
            }
        }
    }

    public override ResultTuple DropTableFile(QualifiedName tableName)
    {
        // Deletes by the qualified name's file path when it has content; otherwise it falls back
        // to the bare table name.
        Storage.FileDelete(tableName.FilePath.HasContent() ? tableName.FilePath : tableName.Name);
        return ResultTuple.Success;
    }

    public override Table FindTable(QualifiedName tableName)
    {
        var result = base.FindTable(tableName);
        // A name match from the base lookup is rejected when its file path differs. Same-named
        // tables in different files therefore stay distinct.
        if (result != null && result.Name.FilePath != tableName.FilePath)
            return null;
        return result;
    }

    public override void FetchSingleTableIndexes(Table table)
    {
    }

    public override void FetchSingleTableConstraints(Table table)
    {
    }

    public IStorage Storage => _storage;

    public override string BasicDescription => Storage.GetStorageName();

    /// <summary>
    /// Always chooses direct loading, whatever the column types.
    /// </summary>
    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
        => LoadMode.Direct;
}
