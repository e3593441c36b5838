/*
 * Settings for one SiardTableWriter run: the target table and folders, columns aligned by position
 * with row values, the format version and LOB inlining; a null InlineLobMaxBytes leaves inlining
 * unlimited.
 */
using Meta.Databases.Siard;

namespace MetaAdapter.Dbs.Siard.NativeSiardWriter;

public class SiardTableWriterOptions
{
    public required string TableName { get; set; }
    public required string SchemaFolder { get; set; }
    public required string TableFolder { get; set; }
    public required SiardColumn[] Columns { get; set; }
    public required string DbFile { get; set; }
    public required SiardVersion SiardVersion { get; set; }
    public bool InlineLob { get; set; } = false;
    public int? InlineLobMaxBytes { get; set; }
    public string? LobFolder { get; set; }
}
