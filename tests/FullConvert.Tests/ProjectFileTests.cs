/*
 * Saves a project with one SQLite source under the alias "src", a SQLite primary and one
 * customized table, then opens the file into a second project object and compares the two field by
 * field. OpenedProject subclasses ReplicationProject3 to reach FromFile and ApplyModelAsync, so
 * the test can pass its own key. The same 32-byte key goes to Save and to OpenAsync.
 */
using System.Text.Json;
using Meta;
using Meta.Interfaces;
using MetaAdapter;
using Util.Json;
using Xunit;

/// <summary>
/// Saving a project and opening it again: ReplicationProject3.Save writes the databases, the
/// options and every table's settings, encrypted with the project key, and ApplyModelAsync
/// rebuilds them from the file's content.
/// </summary>
public class ProjectFileTests
{
    private sealed class OpenedProject : ReplicationProject3
    {
        // The JSON branch of ReplicationProject.LoadFromFileAsync, whose own key is an embedded resource.
        public async Task OpenAsync(string path, byte[] key)
        {
            // FromFile uses the key to turn the saved file back into its JSON text.
            string content = await FromFile(path, key);
            // The text is deserialized as a ReplicationProject2 with the shared default options,
            // then applied onto this object.
            await ApplyModelAsync(JsonSerializer.Deserialize<ReplicationProject2>(content, JsonHelper.OptionsDefault));
        }
    }

    [Fact]
    public async Task SavedProjectOpensWithItsDatabasesAndTableSettings()
    {
        string dir = Directory.CreateTempSubdirectory("fc-project-").FullName;
        IDatabase source = Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = Path.Combine(dir, "source.db") });
        var project = new OpenedProject();
        project.SetProjectUuid(Guid.NewGuid());
        project.AddDatabase("src", source, false);
        project.AssignPrimaryDatabase(new ConnInfo { Type = EngineType.SQLite, Database = Path.Combine(dir, "target.db") });

        // WithDatabaseAlias("src") ties the table to the source that was added under that alias.
        var table = new TableReplicationConfig(project.Type, new QualifiedName("main", "orders").WithDatabaseAlias("src"));
        table.SetIsSelected(true);
        table.TargetName = new QualifiedName("main", "orders_copy");
        table.SourceWhereClause = "id > 10";
        table.SetComparisonKey(["id"]);
        table.AddColumn(new CustomizedColumn("id") { Selected = true, TargetName = "order_id", TargetDataTypeName = "INTEGER" });
        project.AddTable(table, source.NameComparisonMode);

        // The u8 literal gives the UTF-8 bytes of 32 ASCII characters, so the key is 32 bytes
        // long.
        byte[] key = "0123456789abcdef0123456789abcdef"u8.ToArray();
        string file = Path.Combine(dir, "orders.project");
        project.Save(file, "FullConvert", "1.0", key);

        var opened = new OpenedProject();
        await opened.OpenAsync(file, key);

        Assert.Equal(project.GetProjectUuid(), opened.GetProjectUuid());
        Assert.Equal(Path.Combine(dir, "target.db"), opened.GetPrimaryConnectionInfo().Database);
        // FirstConnectionInfo is the source's connection, and the primary one is the target's.
        Assert.Equal(Path.Combine(dir, "source.db"), opened.FirstConnectionInfo.Database);
        TableReplicationConfig loaded = Assert.Single(opened.GetTables());
        Assert.True(loaded.GetIsSelected());
        Assert.Equal("orders_copy", loaded.TargetName.Name);
        Assert.Equal("id > 10", loaded.SourceWhereClause);
        Assert.Equal(["id"], loaded.GetComparisonKey());
        CustomizedColumn column = Assert.Single(loaded.GetColumns());
        // The tuple compares the column's target name and its type in one assertion.
        Assert.Equal(("order_id", "INTEGER"), (column.TargetName, column.TargetDataTypeName));
    }
}
