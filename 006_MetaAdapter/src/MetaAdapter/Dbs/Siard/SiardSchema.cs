/*
 * A schema with its SIARD folder name and table list. It converts to and from SchemaModel by
 * storing FolderIndex and Folder as extended properties.
 */
using System.Diagnostics.CodeAnalysis;
using Meta.Model;
using MetaAdapter.Base.Model;

namespace MetaAdapter.Dbs.Siard;

public class SiardSchema : Schema
{
    private readonly int folderIndex;
    private string folder;

    public SiardSchema(string name, int folderIndex) : base(name)
    {
        Tables = [];
        this.folderIndex = folderIndex;
        // Reads FolderIndex, so folderIndex must be assigned first; an index of 3 gives schema3.
        Folder = $"schema{FolderIndex}";
    }

    /// <summary>
    /// This constructor leaves FolderIndex at 0.
    /// </summary>
    public SiardSchema(string name, string folder) : base(name)
    {
        Tables = [];
        Folder = folder;
    }

    public int FolderIndex => folderIndex;
    public string Folder { get => folder; set => folder = value; }
    public List<SiardTable> Tables { get; }

    [return: NotNullIfNotNull(nameof(item))]
    public static implicit operator SiardSchema?(SchemaModel? item)
    {
        SiardSchema? res = null;
        if (item != null)
        {
            // The folder derived in the constructor is then replaced by the stored Folder string.
            res = new SiardSchema(item.Name, item.ExtendedProperties.GetInt(nameof(FolderIndex)))
            {
                Definition = item.Definition,
                Folder = item.ExtendedProperties.GetString(nameof(Folder)),
            };
        }

        return res;
    }

    [return: NotNullIfNotNull(nameof(item))]
    public static implicit operator SchemaModel?(SiardSchema? item)
    {
        SchemaModel? res = null;
        if (item != null)
        {
            // FolderIndex is stored as text and read back with GetInt, so a round trip keeps both
            // the index and the folder.
            res = new(item.Name.ToString())
            {
                Definition = item.Definition,
                ExtendedProperties =
                {
                    { nameof(FolderIndex), item.FolderIndex.ToString() },
                    { nameof(Folder), item.Folder },
                },
            };
        }

        return res;
    }

    public override string ToString()
    {
        return $"{Name}[{Folder}]";
    }
}
