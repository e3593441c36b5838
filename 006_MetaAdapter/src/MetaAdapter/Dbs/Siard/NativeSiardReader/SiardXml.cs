/*
 * The element and attribute names of SIARD's metadata.xml and table XML that
 * SiardTableReader looks up; they are the names SiardDatabaseWriter and SiardTableWriter write.
 * NotNull names the nullable element, so its text is the inverse of NotNull.
 */
namespace MetaAdapter.Dbs.Siard.NativeSiardReader;

internal static class SiardXml
{
    public const string SchemasElement = "schemas";
    public const string SchemaElement = "schema";
    public const string TablesElement = "tables";
    public const string TableElement = "table";
    public const string Columns = "columns";
    public const string ColumnElement = "column";
    public const string Name = "name";
    public const string TypeElement = "type";
    public const string NotNull = "nullable";
    public const string LobFolderElement = "lobFolder";
    public const string DescriptionElement = "description";
    public const string PrimaryKeyElement = "primaryKey";
    public const string CandidateKeys = "candidateKeys";
    public const string CandidateKeyElement = "candidateKey";
    public const string Constraints = "foreignKeys";
    public const string ConstraintElement = "foreignKey";
    public const string ReferencedSchema = "referencedSchema";
    public const string ReferencedTable = "referencedTable";
    public const string Reference = "reference";
    public const string ColumnTarget = "referenced";
    public const string OnDeleteElement = "deleteAction";
    public const string OnUpdateElement = "updateAction";
    public const string Row = "row";
    public const string ColumnFile = "file";
    public const string DigestTypeElement = "digestType";
    public const string DigestElement = "digest";
}

/// <summary>
/// Prefixes of a lob folder or lob file path: "../" leaves the archive for the folder that holds the
/// SIARD file, "./" stays relative inside the archive.
/// </summary>
internal static class SiardGeneralHelpers
{
    public const string ArchivePathDelimiter = "../";
    public const string RelativePathDelimiter = "./";
}
