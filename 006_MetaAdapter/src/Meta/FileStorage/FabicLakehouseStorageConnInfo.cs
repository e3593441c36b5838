/*
 * Carries the two identifiers that locate a lakehouse: a workspace ID and a lakehouse database ID.
 * Both are free strings serialized under their own names. Neither is checked here, so an empty or
 * non-GUID string is stored as is, and the hash and debugger text are built from these raw values.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Text.Json.Serialization;
using Util.Json;
using Util.Interfaces;

namespace Meta.FileStorage;

[DebuggerDisplay("{debuggerDisplay,nq}")]
public class FabicLakehouseStorageConnInfo : ISerializableFragment, IToReport
{
    private string? lakehouseWorkspace;
    private string? lakehouseDatabase;

    [JsonPropertyName("LakehouseWorkspace")]
    [Display(Name = "Lakehouse Workspace ID", Description = "GUID identifier of your Workspace.")]
    [SuppressMessage("Code Review", "S6964:Id Server Uris and UUIDs probably shouldn't be Logged or rendered", Justification = "guid are not critical")]
    public string? LakehouseWorkspace
    {
        get => lakehouseWorkspace;
        set => lakehouseWorkspace = value;
    }
    [JsonPropertyName("LakehouseDatabase")]
    [Display(Name = "Lakehouse Database ID", Description = "GUID identifier of your Lakehouse.")]
    public string? LakehouseDatabase
    {
        get => lakehouseDatabase;
        set => lakehouseDatabase = value;
    }

    public override int GetHashCode()
    {
        // Two instances with the same workspace and database strings hash alike. String hashing is
        // case-sensitive, so the same GUID written in different case hashes differently.
        return HashCode.Combine(LakehouseWorkspace, LakehouseDatabase);
    }
    /// <summary>
    /// The debugger line shows only the workspace, so two lakehouses in one workspace look the same
    /// in the debugger.
    /// </summary>
    private string debuggerDisplay() => $"* {MetaConstants.Server.AzureDataLakeStorage}//{LakehouseWorkspace}";
}
