/*
 * Holds table metadata bound to a SIARD schema and a folder in the archive. Tables read from an
 * archive keep the folder named in their metadata. Target tables get folder tableN, where N is the
 * schema's table count at construction time, so creation order fixes folder names. Both of those
 * constructors register the table in its schema's list; the two-argument constructor leaves schema
 * and folder unset.
 */
using System.Collections.Generic;
using System.Linq;
using Meta.Model;
using Index = Meta.Model.Index;
using Meta;

namespace MetaAdapter.Dbs.Siard;

public class SiardTable : Table
{
    public SiardSchema Schema { get; set; }
    public string Folder { get; }
    public int FolderIndex { get; } = -1;

    public SiardTable(QualifiedName name, SiardDatabase db) : base(name, db)
    {
    }

    // this constructor should be called as late as possible
    // primarily the schema should have had its members assigned
    public SiardTable(QualifiedName name, SiardDatabase db, SiardSchema schema) : base(name, db)
    {
        Schema = schema;
        // The count is read before the table is added, so a schema's first table gets table0.
        FolderIndex = Schema.Tables.Count;
        Folder = $"table{FolderIndex}";
        Schema.Tables.Add(this);
    }

    public SiardTable(QualifiedName name, SiardDatabase db, string folder, SiardSchema siardSchema, string comment) : base(name, db)
    {
        Schema = siardSchema;
        Folder = folder;
        Comment = comment;
        Schema.Tables.Add(this);
    }

    public override TableColumn AddColumn(string colName)
    {
        return AddColumn(new SiardColumn(colName, this.ParentDatabase.Engine));
    }

    public Index PrimaryKey => Indexes.FirstOrDefault(index => index.Type == IndexType.Primary);

    public IEnumerable<Index> CandidateKeys => Indexes.Where(index => index.Type == IndexType.Unique);

    public IEnumerable<Constraint> CheckConstraints => Constraints.Where(constraint => constraint.Type == ConstraintType.Check);

    public override string ToString()
    {
        return $"{Name} SIARD {Schema?.Folder}, {Folder}";
    }
}
