/*
 * Converts a live Meta.Database into an immutable snapshot of its settings and object collections,
 * and writes such a snapshot back into a database. The implicit conversion copies each live
 * collection into a list, turning every item into its model type, then freezes the lists as
 * immutable arrays. FromModel reverses this: it sets the scalar settings, clears each collection
 * on the target and re-adds the non-null items. Views, functions and procedures travel only when
 * the database is an IParsingDatabase. Equality compares every setting and then each collection
 * regardless of order, while the hash uses only the settings.
 */
using System.Collections.Immutable;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Util.Extensions;
using Util.Json.Attributes;

namespace MetaAdapter.Base.Model;

/// <summary>
/// Serializable mirror of a database metadata model.
/// Contains schemas, tables, views, functions, procedures, and other relational objects,
/// and can round-trip between this DTO form (<see cref="DatabaseModel"/>) and the live <see cref="Meta.Database"/>.
/// </summary>
[ToJson(IgnoreEmptyCollection = true)]
[DebuggerDisplay("{debuggerDisplay,nq}")]
public class DatabaseModel : IEquatable<DatabaseModel>
{
    /// <summary>
    /// Needed by object initializers, which fill the init-only properties, as the conversion below
    /// does.
    /// </summary>
    public DatabaseModel()
    {
    }

    public QualifiedNameModel Name { get; init; }
    public EngineType EngineType { get; init; }

    /// <summary>Server version string.</summary>
    public string Version { get; init; }
    public bool IsUnicode { get; init; }
    public string Collation { get; init; }

    /// <summary>True if the engine supports spatial types.</summary>
    public bool SupportsSpatial { get; init; }

    /// <summary>True if the engine supports extended string literals.</summary>
    public bool SupportsExtendedStrings { get; set; }

    /// <summary>Case sensitivity mode for identifier comparison on this database.</summary>
    public IdentifierComparisonMode ComparisonMode { get; init; }

    /// <summary>Quote-escape convention used for string literals.</summary>
    public QuoteEscape EscapeMode { get; init; }

    /// <summary>Local infile setting, if known.</summary>
    public bool? LocalInfile { get; init; }

    /// <summary>Maximum packet size, if known.</summary>
    public int? MaxPacketSize { get; init; }

    /// <summary>Database compatibility level, if known.</summary>
    public int? CompatibilityLevel { get; init; }

    /// <summary>
    /// Each collection defaults to an empty array rather than a default ImmutableArray, so the
    /// Length checks and enumeration in comparison and write-back always have an initialized array
    /// to work on.
    /// </summary>
    public ImmutableArray<SchemaModel> Schemas { get; init; } = ImmutableArray<SchemaModel>.Empty;
    public ImmutableArray<UserDataTypeModel> UserDataTypes { get; init; } = ImmutableArray<UserDataTypeModel>.Empty;
    public ImmutableArray<SequenceModel> Sequences { get; init; } = ImmutableArray<SequenceModel>.Empty;
    public ImmutableArray<TableModel> Tables { get; init; } = ImmutableArray<TableModel>.Empty;
    public ImmutableArray<IndexInfoModel> IndexInfos { get; init; } = ImmutableArray<IndexInfoModel>.Empty;
    public ImmutableArray<FkInfoModel> FkInfos { get; init; } = ImmutableArray<FkInfoModel>.Empty;
    public ImmutableArray<ViewModel> Views { get; init; } = ImmutableArray<ViewModel>.Empty;
    public ImmutableArray<FunctionModel> Functions { get; init; } = ImmutableArray<FunctionModel>.Empty;
    public ImmutableArray<ProcedureModel> Procedures { get; init; } = ImmutableArray<ProcedureModel>.Empty;

    /// <summary>
    /// Creates a model from a live <see cref="Meta.Database"/> instance.
    /// All schemas, tables, indexes, FKs, views, functions, and procedures are copied.
    /// </summary>
    /// <param name="item">The live database to read from; if <c>null</c>, <c>null</c> is returned.</param>
    [return: NotNullIfNotNull("item")]
    public static implicit operator DatabaseModel(Meta.Database item)
    {
        if (item is null)
            return null;

        // Each list collects the live items, and adding an item to a typed list turns it into its
        // model type; a null source collection leaves its list empty, which gives an empty array.
        var schemas = new List<SchemaModel>();
        var userDataTypes = new List<UserDataTypeModel>();
        var sequences = new List<SequenceModel>();
        var tables = new List<TableModel>();
        var indexInfos = new List<IndexInfoModel>();
        var fkInfos = new List<FkInfoModel>();

        item.Schemas?.ForEach(a => schemas.Add(a));
        item.UserDataTypes?.ForEach(a => userDataTypes.Add(a));
        item.Sequences?.ForEach(a => sequences.Add(a));
        item.Tables?.ForEach(a => tables.Add(a));
        item.IndexInfos?.ForEach(a => indexInfos.Add(a));
        item.FkInfos?.ForEach(a => fkInfos.Add(a));

        var views = new List<ViewModel>();
        var functions = new List<FunctionModel>();
        var procedures = new List<ProcedureModel>();

        // Only a parsing database carries views, functions and procedures; for any other database
        // these three stay empty arrays.
        if (item is IParsingDatabase pdb)
        {
            pdb.Views?.ForEach(a => views.Add(a));
            pdb.Functions?.ForEach(a => functions.Add(a));
            pdb.Procedures?.ForEach(a => procedures.Add(a));
        }

        // ToArray returns arrays that no other code holds, so wrapping them with AsImmutableArray
        // without a copy keeps them immutable in practice. EngineType and EscapeMode are read from
        // the database's engine, not from the database itself.
        return new DatabaseModel
        {
            Name = item.Name,
            EngineType = item.Engine.Type,
            Version = item.Version,
            IsUnicode = item.IsUnicode,
            Collation = item.Collation,
            SupportsSpatial = item.SupportsSpatial,
            SupportsExtendedStrings = item.SupportsExtendedStrings,
            ComparisonMode = item.NameComparisonMode,
            EscapeMode = item.Engine.EscapeMode ?? default,
            LocalInfile = item.LocalInfile,
            MaxPacketSize = item.MaxPacketSize,
            CompatibilityLevel = item.CompatibilityLevel,
            Schemas = ImmutableCollectionsMarshal.AsImmutableArray(schemas.ToArray()),
            UserDataTypes = ImmutableCollectionsMarshal.AsImmutableArray(userDataTypes.ToArray()),
            Sequences = ImmutableCollectionsMarshal.AsImmutableArray(sequences.ToArray()),
            Tables = ImmutableCollectionsMarshal.AsImmutableArray(tables.ToArray()),
            IndexInfos = ImmutableCollectionsMarshal.AsImmutableArray(indexInfos.ToArray()),
            FkInfos = ImmutableCollectionsMarshal.AsImmutableArray(fkInfos.ToArray()),
            Views = ImmutableCollectionsMarshal.AsImmutableArray(views.ToArray()),
            Functions = ImmutableCollectionsMarshal.AsImmutableArray(functions.ToArray()),
            Procedures = ImmutableCollectionsMarshal.AsImmutableArray(procedures.ToArray()),
        };
    }

    /// <summary>
    /// Writes this model back into a live <see cref="Meta.Database"/>, replacing all child collections.
    /// </summary>
    /// <remarks>Clears all existing schemas, tables, sequences, indexes, FKs, views, functions, and procedures
    /// before adding the new ones.  <paramref name="getColumn"/> is passed on when hydrating tables.</remarks>
    /// <param name="db">The target database to populate; if <c>null</c>, the call is a no-op.</param>
    /// <param name="getColumn">A factory used to allocate new column instances during hydration.</param>
    [return: NotNullIfNotNull("db")]
    public void FromModel(Meta.Database db, Func<TableColumn> getColumn)
    {
        // A null target does nothing, so callers can pass an optional database without checking it
        // first.
        if (db is null)
            return;

        db.Name = Name;
        // Version is written to the parent server rather than the database, so db.ParentServer,
        // like db.Engine below, must be non-null because both are dereferenced.
        db.ParentServer.Version = Version;
        db.IsUnicode = IsUnicode;
        db.Collation = Collation;
        db.SupportsSpatial = SupportsSpatial;
        db.SupportsExtendedStrings = SupportsExtendedStrings;
        db.NameComparisonMode = ComparisonMode;
        db.Engine.EscapeMode = EscapeMode;
        db.LocalInfile = LocalInfile;
        db.MaxPacketSize = MaxPacketSize;
        db.CompatibilityLevel = CompatibilityLevel;

        // Every collection is cleared before the adds, so writing into a database that already
        // holds objects replaces them instead of appending duplicates.
        db.ClearSchemas();
        db.ClearUserDataTypes();
        db.SequencesClear();
        db.ClearTables();
        db.IndexInfos.Clear();
        db.FkInfos.Clear();

        // Null entries in the model are skipped. Sequences are rebuilt for the target's engine
        // type, and tables are rebuilt with the target and the getColumn factory; neither is added
        // as it stands.
        Schemas.Where(a => a is not null).ForEach(a => db.AddSchema(a));
        UserDataTypes.Where(a => a is not null).ForEach(a => db.AddUserDataType(a));
        Sequences.Where(a => a is not null).ForEach(a => db.SequenceAdd(a.FromModel(db.Engine.Type)));
        Tables.Where(a => a is not null).ForEach(a => db.AddTable(a.FromModel(db, getColumn)));
        IndexInfos.Where(a => a is not null).ForEach(a => db.IndexInfos.Add(a));
        FkInfos.Where(a => a is not null).ForEach(a => db.FkInfos.Add(a));

        // The parsing-only collections are cleared and refilled only when the target is an
        // IParsingDatabase. For any other target, the model's views, functions and procedures are
        // not written.
        if (db is IParsingDatabase pdb)
        {
            pdb.ClearViews();
            pdb.ClearFunctions();
            pdb.ClearProcedures();

            Views.Where(a => a is not null).ForEach(a => pdb.AddView(a));
            Functions.Where(a => a is not null).ForEach(a => pdb.AddFunction(a));
            Procedures.Where(a => a is not null).ForEach(a => pdb.AddProcedure(a));
        }
    }

    /// <summary>
    /// Compares all child collections with another model,
    /// returning <c>true</c> only if every collection contains the same elements regardless of order.
    /// </summary>
    private bool CompareListByValue(DatabaseModel a)
    {
        // The && chain stops at the first collection that differs.
        return
            AreSameItems(Schemas, a.Schemas) &&
            AreSameItems(UserDataTypes, a.UserDataTypes) &&
            AreSameItems(Sequences, a.Sequences) &&
            AreSameItems(Tables, a.Tables) &&
            AreSameItems(IndexInfos, a.IndexInfos) &&
            AreSameItems(FkInfos, a.FkInfos) &&
            AreSameItems(Views, a.Views) &&
            AreSameItems(Functions, a.Functions) &&
            AreSameItems(Procedures, a.Procedures);
    }

    /// <summary>
    /// Both operators go through the static object.Equals, which settles null on either side before
    /// calling the Equals(object) override, so two null models compare equal.
    /// </summary>
    public static bool operator ==(DatabaseModel left, DatabaseModel right) => Equals(left, right);
    public static bool operator !=(DatabaseModel left, DatabaseModel right) => !Equals(left, right);

    /// <summary>
    /// Built from EngineType, the name's DatabaseAlias and Name. The text also takes part in both
    /// equality and hashing.
    /// </summary>
    private string debuggerDisplay =>
        $"{StringResolver.GetString(1332240656)}{StringResolver.GetString(1332326976)}{EngineType}{StringResolver.GetString(1332343630)}{Name?.DatabaseAlias}{StringResolver.GetString(1332343630)}{Name}";

    /// <summary>
    /// Compares two immutable arrays by length then checks that each item occurs equally often in both,
    /// giving order-independent equality.
    /// </summary>
    internal static bool AreSameItems<T>(ImmutableArray<T> a, ImmutableArray<T> b)
    {
        // Length is checked first, then each distinct item of a must occur as often in b, using
        // each type's own equality. Example: [x, y] against [y, x] has equal lengths and equal
        // counts, so the result is true; [x, y] against [x, z] finds no y in b, so the result is
        // false.
        return a.Length == b.Length && a.GroupBy(x => x).All(g => g.Count() == b.Count(y => EqualityComparer<T>.Default.Equals(y, g.Key)));
    }

    /// <summary>
    /// Scalar settings are checked first and the collections last, so most differing models return
    /// before any collection is compared.
    /// </summary>
    private static bool AreEqual(DatabaseModel a, DatabaseModel b)
    {
        if (!Equals(a.Name, b.Name))
            return false;
        if (a.EngineType != b.EngineType)
            return false;
        if (!Equals(a.Version, b.Version))
            return false;
        if (a.IsUnicode != b.IsUnicode)
            return false;
        if (!Equals(a.Collation, b.Collation))
            return false;
        if (a.SupportsSpatial != b.SupportsSpatial)
            return false;
        if (a.SupportsExtendedStrings != b.SupportsExtendedStrings)
            return false;
        if (a.ComparisonMode != b.ComparisonMode)
            return false;
        if (a.EscapeMode != b.EscapeMode)
            return false;
        // These are lifted nullable comparisons: null equals null, and null differs from any
        // value.
        if (a.LocalInfile != b.LocalInfile)
            return false;
        if (a.MaxPacketSize != b.MaxPacketSize)
            return false;
        if (a.CompatibilityLevel != b.CompatibilityLevel)
            return false;
        if (!Equals(a.debuggerDisplay, b.debuggerDisplay))
            return false;
        if (!a.CompareListByValue(b))
            return false;
        return true;
    }

    /// <summary>
    /// Null is never equal, and the same reference returns true before the field-by-field
    /// comparison.
    /// </summary>
    public virtual bool Equals(DatabaseModel other)
    {
        if (other is null)
            return false;
        if (ReferenceEquals(this, other))
            return true;
        return AreEqual(this, other);
    }

    public override bool Equals(object obj)
    {
        if (obj is null)
            return false;
        if (ReferenceEquals(this, obj))
            return true;
        // Runtime types must match exactly, so through this overload a DatabaseModel never equals
        // an instance of a derived class.
        return GetType() == obj.GetType() && AreEqual(this, (DatabaseModel)obj);
    }

    /// <summary>
    /// Only the scalar settings and the debugger text are hashed, not the collections. Models that
    /// compare equal still get equal hashes, because AreEqual checks all of these values.
    /// </summary>
    public override int GetHashCode()
    {
        var hash = Name?.GetHashCode() ?? 0;
        // Each step multiplies the running hash by 397 and XORs in the next value. For example, a
        // running hash of 2 and an engine hash of 5 give 794 ^ 5 = 799.
        hash = hash * 397 ^ EngineType.GetHashCode();
        hash = hash * 397 ^ (Version?.GetHashCode() ?? 0);
        hash = hash * 397 ^ IsUnicode.GetHashCode();
        hash = hash * 397 ^ (Collation?.GetHashCode() ?? 0);
        hash = hash * 397 ^ SupportsSpatial.GetHashCode();
        hash = hash * 397 ^ SupportsExtendedStrings.GetHashCode();
        hash = hash * 397 ^ ComparisonMode.GetHashCode();
        hash = hash * 397 ^ EscapeMode.GetHashCode();
        // A Nullable with no value hashes to 0, so settings left unknown need no null check.
        hash = hash * 397 ^ LocalInfile.GetHashCode();
        hash = hash * 397 ^ MaxPacketSize.GetHashCode();
        hash = hash * 397 ^ CompatibilityLevel.GetHashCode();
        hash = hash * 397 ^ (debuggerDisplay?.GetHashCode() ?? 0);
        return hash;
    }
}
