/*
 * Holds the parts of one table's definition in private lists and exposes copies of them. The lists
 * are columns, indexes and constraints. Lookups by name try an exact match first and then fall
 * back to EqualsSimple. Several members choose which columns identify a row, searching the primary
 * key, then unique indexes, then incrementing columns. GetSql turns the columns into a CREATE
 * TABLE statement through the database's Expanded, Engine and each column's Ddl. The Definition
 * properties call it with the parent database.
 */
#nullable enable
using Meta.Interfaces;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using Util.Extensions;

namespace Meta.Model;

/// <summary>
/// Represents a table in a database, defined with <see cref="QualifiedName"/> and associated metadata and features.
/// </summary>
[DebuggerDisplay($"{{{nameof(DebuggerDisplay)}, nq}}")]
public abstract class Table : IDatabaseObject
{
    /// <summary>
    /// Subclasses supply this overload; the overloads below only append columns that already exist.
    /// </summary>
    public abstract TableColumn AddColumn( string colName );

	protected Table( QualifiedName tableName, IDatabase db )
	{
		// A null name is rejected at once; a blank name is replaced below instead of rejected.
		ArgumentNullException.ThrowIfNull( tableName, nameof(tableName) );

		// The default name is set on the result of Clone, not on the argument passed in.
		if (tableName.Name.IsNullOrWhiteSpace())
        {
            tableName = tableName.WithName("MyTable");
        }
		this.Name = tableName;
		this.ParentDatabase = db;
	}

	public QualifiedName Name { get; init; }
	public IDatabase? ParentDatabase { get; protected set; }

	public string? DefaultCharset { get; set; }
	public string? Comment { get; set; }
	public long? Records { get; set; }
	public long? Bytes { get; set; }

	#region Columns

	/// <summary>
	/// Columns stay in insertion order, which is also the order GetSql writes them in.
	/// </summary>
	private readonly List<TableColumn> cols = new();
	/// <summary>
	/// Returns a new array on every read, so changing it leaves the table unchanged.
	/// </summary>
	public TableColumn[] Columns => cols.ToArray();
	public string[] ColumnNames => cols.Select( a => a.Name ).ToArray();
	/// <summary>
	/// True as soon as any column has been added, so a table with no columns always reads as not
	/// fetched.
	/// </summary>
	public bool ColumnsFetched => cols.Count > 0;

	/// <summary>
	/// Returns the first usable choice, or an empty array. The order is: the primary key, then the
	/// unique index with the fewest columns, then all incrementing columns, then the clustered
	/// index. For example, with no primary key and unique indexes of 3 and 1 columns, the 1-column
	/// index is returned.
	/// </summary>
	public string[] GetColumnsInFirstPrimaryOrUniqueKeyOrIncrementing()
    {
        // MinBy returns null when there are no unique indexes, which lets the fallbacks below run.
        var importantIndex = Indexes.FirstOrDefault( a => a.IsPrimary ) 
                             ?? Indexes.Where( a => a.IsUnique ).MinBy( a => a.ColumnCount );
        var names = importantIndex?.ColumnNames;
        // An index found with zero column names counts as not found, so the search moves on to
        // incrementing columns.
        if (names is null or { Length: 0 })
            names = Columns?.Where(a => a.Incrementing).Select(a => a.Name).ToArray();

        // With no clustered index either, the result is an empty array, never null.
        if (names is null or { Length: 0 })
            names = Indexes.FirstOrDefault( a => a.SubType == IndexSubType.Clustered )?.ColumnNames ?? [];

        return names;
    }

    /// <summary>
    /// Lazy iterator; the table is read only when the sequence is enumerated, not when the method
    /// is called. It yields every candidate rather than one. The order is the primary key (found
    /// through Type.IsPrimary rather than IsPrimary), then unique indexes from fewest columns up,
    /// then each incrementing column as a one-element array.
    /// </summary>
    public IEnumerable<string[]> GetColumnsNamesInPkOrUniqueKeys()
    {
        var pk = Indexes.FirstOrDefault( a => a.Type.IsPrimary() );
        if (pk is { } ix)
            yield return ix.ColumnNames;

        // OrderBy is stable, so unique indexes with equal column counts keep the order in which
        // they were added.
        var all = Indexes.Where( a => a.IsUnique ).OrderBy( a => a.ColumnCount ).Select( a => a.ColumnNames );
        foreach ( var ii in all )
            yield return ii;

        // last resort guess, first auto incrementing
        foreach ( var col in Columns.Where( a => a.Incrementing ) )
            yield return [col.Name];
    }

    /// <summary>
    /// Add given column to current columns.
    /// </summary>
    /// <param name="column"><see cref="TableColumn"/></param>
    /// <returns>The same <see cref="TableColumn"/> object</returns>
    public TableColumn AddColumn( TableColumn column )
	{
		// There is no duplicate check, so adding a column with an existing name leaves two
		// matches, and FindColumn returns the first.
		this.cols.Add( column );
		return column;
	}

    /// <summary>
    /// Passing a null array makes AddRange throw ArgumentNullException.
    /// </summary>
    public void AddColumn( params TableColumn[] column )
    {
        this.cols.AddRange( column );
    }

    /// <summary>
    /// Finds a column by name. Often using string comparison rules for <see cref="string.Equals(string)"/>
    /// </summary>
    /// <param name="columnName">Column name to lookup/></param>
    /// <returns>Column instance that matches name, or null if none.</returns>
    public TableColumn? FindColumn( string columnName )
    {
        // The exact match is tried first so it wins over an earlier column that only matches
        // through EqualsSimple.
        return cols.FirstOrDefault( a => a.Name.Equals(columnName) )
               ?? cols.FirstOrDefault( a => a.Name.EqualsSimple( columnName ) );
    }

    /// <summary>
    /// Finds a column by name, and throws an exception if it cannot be found. Matching is performed in the same way
    /// as <see cref="FindColumn"/>"/>
    /// </summary>
    /// <param name="columnName">The name of the column.</param>
    /// <returns>Column instance, if found.</returns>
    /// <exception cref="Exception">If the column cannot be found by the name.</exception>
    public TableColumn GetColumn( string columnName )
    {
        // Same matching as FindColumn; only the not-found case differs, throwing a plain Exception
        // that names the column and the table.
        var ret = FindColumn( columnName );
        if ( ret is null )
            throw new Exception( $"Column `{columnName}` not found in `{Name}`" );

        return ret;
    }

    /// <summary>
    /// Remove all columns of this table/view.
    /// </summary>
    public void ClearColumns()
    {
        cols.Clear();
    }


    /// <summary>
    /// Remove a column of this table/view.
    /// </summary>
    /// <param name="colName">Column name to remove.</param>
    /// <returns>Removed <see cref="TableColumn"/>, or null if not matched.</returns>
    public TableColumn? RemoveColumn( string colName )
    {
        // Removes only the column FindColumn picks; any further columns with the same name remain.
        var col = FindColumn( colName );
        if ( col is null )
            return null;

        this.cols.Remove( col );
        return col;
    }
    #endregion // #region Columns

    #region // #region Indexes

    /// <summary>
    /// No uniqueness of index names is enforced; FindIndex returns the first match.
    /// </summary>
    private readonly List<Index> idxs = new();
    public Index[] Indexes => idxs.ToArray();

    /// <summary>
    /// Primary indexes come first, then unique ones, then the rest. Array.Sort is not stable, so
    /// indexes of the same rank may not keep insertion order. Sorting works on the copy from
    /// Indexes, leaving idxs untouched.
    /// </summary>
    public IEnumerable<Index> IndexesSortedByImportance
    {
        get
        {
            var ret = Indexes;
            Array.Sort(ret, ( a, b ) =>
            {
                if ( a.IsPrimary && !b.IsPrimary ) return -1;
                if ( !a.IsPrimary && b.IsPrimary ) return 1;
                if ( a.IsUnique && !b.IsUnique ) return -1;
                if ( !a.IsUnique && b.IsUnique ) return 1;
                return 0;
            } );

            return ret;
        }
    }

    /// <summary>
    /// Remove all indexes of this table.
    /// </summary>
    public void ClearIndexes()
    {
        idxs.Clear();
    }

    /// <summary>
    /// Add given <see cref="Index"/>
    /// </summary>
    /// <param name="index"><see cref="Index"/></param>
    public void AddIndex( Index index )
    {
        idxs.Add( index );
    }

    public void AddIndexes( IEnumerable<Index> items )
    {
        idxs.AddRange(items);
    }

    /// <summary>
    /// Create and add new <see cref="Index"/> with non-empty index name
    /// </summary>
    /// <param name="indexName">Name of new index. Must not be empty ("").</param>
    /// <returns>Newly created <see cref="Index"/>.</returns>
    /// <exception cref="Exception">Name is empty</exception>
    public Index AddIndex( string indexName )
	{
		// Names for which IsNullOrEmpty holds throw; no check is made for an existing index with
		// the same name.
		if ( indexName.IsNullOrEmpty() )
			throw new Exception( $"Empty index `{indexName}` for table {Name}" );

		// Every new index starts as Standard; the overload below changes the type afterwards.
		var ret = new Index( indexName, Name, IndexType.Standard ) { };
		idxs.Add( ret );
		return ret;
	}

	public Index AddIndex( string indexName, IndexType indexType )
	{
		var ret = AddIndex( indexName );
		ret.Type = indexType;
		return ret;
	}

	/// <summary>
	/// Safe get or add, safe with non-exist key
	/// </summary>
	/// <param name="indexName"><see cref="Index.Name"/></param>
	/// <returns><see cref="Index"/></returns>
	public Index GetOrAddIndex( string indexName )
	{
		return FindIndex( indexName ) ?? AddIndex( indexName );
	}

	public Index GetOrAddPrimaryKey( string indexName )
	{
		// If a primary key already exists it is returned whatever its name, and indexName is
		// ignored; the name is used only when a new primary key is created.
		return idxs.FirstOrDefault( a => a.IsPrimary ) ?? AddIndex( indexName, IndexType.Primary );
	}

	/// <summary>
	/// Find an index, matching the given name.
	/// </summary>
	/// <param name="indexName"><see cref="Index.Name"/></param>
	/// <returns><see cref="Index"/> It null, not found.</returns>
	public Index? FindIndex( [AllowNull] string indexName )
	{
        // Names without content return null without searching.
        if ( !indexName.HasContent() )
            return null;

		// Exact == match first, then EqualsSimple, the same two-step rule as FindColumn.
		return idxs.FirstOrDefault( a => a.Name == indexName )
		       ?? idxs.FirstOrDefault( a => a.Name.EqualsSimple( indexName ) );
	}

	/// <summary>
	/// Remove matching index
	/// </summary>
	/// <param name="ix"><see cref="Index"/></param>
	public void RemoveIndex( Index ix )
	{
		// Does nothing if the index is not in the list.
		idxs.Remove( ix );
	}
	#endregion // #region Indexes

	#region // #region Constraints

	private readonly List<Constraint> cons = new();
	/// <summary>
	/// Exposes the live list rather than a copy, so adding or removing constraints while
	/// enumerating this throws InvalidOperationException.
	/// </summary>
	public IEnumerable<Constraint> Constraints => cons;
	/// <summary>
	/// Filtered lazily on each enumeration, so it reflects later changes to Type.
	/// </summary>
	public IEnumerable<Constraint> ForeignKeys => Constraints.Where( a => ConstraintType.ForeignKey == a.Type );

	/// <summary>
	/// Tracks a Constraint with existing Constraint Name
	/// </summary>
	/// <param name="constraint"><see cref="Constraint"/></param>
	public void AddConstraint( Constraint constraint )
	{
		cons.Add( constraint );
	}

	public void AddConstraints( IEnumerable<Constraint> items )
	{
		cons.AddRange(items);
	}

	/// <summary>
	/// Create a new Constraint with Constraint Name.
	/// </summary>
	/// <param name="constraintName">Constraint Name</param>
	/// <returns>New <see cref="Constraint"/>. <see cref="Constraint.Type"/> == <see cref="ConstraintType.Unknown"/></returns>
	public Constraint AddConstraint( string constraintName )
	{
		// Wraps the string with isDefinitelyUnqualified: false, the same wrapping every string
		// overload in this region uses.
		return AddConstraint( QualifiedName.CreateFromParts( constraintName ) );
	}

	/// <summary>
	/// Create a new Constraint with Constraint Name.
	/// </summary>
	/// <param name="constraintName">Constraint Name</param>
	/// <returns>New <see cref="Constraint"/>. <see cref="Constraint.Type"/> == <see cref="ConstraintType.Unknown"/></returns>
	public Constraint AddConstraint( QualifiedName constraintName )
	{
		// New constraints start as Unknown; callers such as AddOrUpdateForeignKey set the real
		// type afterwards.
		if ( constraintName.IsNullOrEmpty() )
			throw new Exception( $"Empty constraint `{constraintName}` for table {Name}" );

		var ret = new Constraint( constraintName, Name, ConstraintType.Unknown ) { };
		cons.Add( ret );
		return ret;
	}

	/// <summary>
	/// Safe get or add, safe with non-exist key
	/// </summary>
	/// <param name="constraintName">Constraint Name</param>
	/// <returns>Constraint</returns>
	public Constraint GetOrAddConstraint( string constraintName )
	{
		return GetOrAddConstraint( QualifiedName.CreateFromParts( constraintName ) );
	}

	/// <summary>
	/// Safe get or add, safe with non-exist key
	/// </summary>
	/// <param name="constraintName">Constraint Name</param>
	/// <returns>Constraint</returns>
	public Constraint GetOrAddConstraint( QualifiedName constraintName )
	{
		return FindConstraint( constraintName ) ?? AddConstraint( constraintName );
	}

	/// <summary>
	/// Add or update Foreign Key constraint by name, foreign table name
	/// </summary>
	/// <param name="constraintName">Constraint Name</param>
	/// <param name="refTableName">Foreign/referring table name</param>
	/// <returns>Foreign key Constraint</returns>
	public Constraint AddOrUpdateForeignKey( string constraintName, QualifiedName refTableName )
	{
		return AddOrUpdateForeignKey( QualifiedName.CreateFromParts( constraintName ), refTableName );
	}

	/// <summary>
	/// Add or update Foreign Key constraint by name, foreign table name
	/// </summary>
	/// <param name="constraintName">Constraint Name</param>
	/// <param name="refTableName">Foreign/referring table name</param>
	/// <returns>Foreign key Constraint</returns>
	public Constraint AddOrUpdateForeignKey( QualifiedName constraintName, QualifiedName refTableName )
	{
		// Both names are checked before anything is looked up or added, so a failure leaves the
		// constraint list unchanged.
		if ( constraintName.IsNullOrEmpty() )
			throw new Exception( $"Empty constraint `{constraintName}` for table {Name}" );

		if ( refTableName.IsNullOrEmpty() )
			throw new Exception( $"Empty Foreign Key `{refTableName}` for table {Name}" );

		// An existing constraint with this name is reused whatever its type and turned into a
		// foreign key. For example, a unique constraint named C1 becomes a foreign key to
		// refTableName.
		var ret = GetOrAddConstraint( constraintName );
		ret.Type = ConstraintType.ForeignKey;
		ret.ForeignTableName = refTableName;
		return ret;
	}

	/// <summary>
	/// Find Constraint by Constraint Name (non-Qualified). First try to find fully qualifed name, then non-qualified name
	/// </summary>
	/// <param name="constraintName">Constraint Name</param>
	/// <returns>Constraint</returns>
	public Constraint? FindConstraint( [AllowNull] string constraintName )
	{
		return FindConstraint( QualifiedName.CreateFromParts( constraintName ) );
	}

	/// <summary>
	/// Find Constraint by Constraint Name (non-Qualified). First try to find fully qualifed name, then non-qualified name
	/// </summary>
	/// <param name="constraintName">Constraint Name</param>
	/// <returns>Constraint</returns>
	public Constraint? FindConstraint( QualifiedName constraintName )
	{
		if ( constraintName.IsNullOrEmpty() )
			return null;

		// Equals on the full name is tried before EqualsSimple, so an exact match beats a looser
		// one.
		return cons.FirstOrDefault( a => a.Name.Equals( constraintName ) )
		       ?? cons.FirstOrDefault( a => a.Name.EqualsSimple( constraintName ) );
	}

	/// <summary>
	/// Clear previously stored constraints
	/// </summary>
	public void ClearConstraints()
	{
		// Column-level constraints are cleared along with the table's own list.
		foreach ( var a in Columns )
			a.ClearConstraints();

		cons.Clear();
	}

	public void RemoveConstraint( string constraintName )
	{
		// Only the first match is removed; an unknown name is ignored.
		Constraint? orDefault = FindConstraint(constraintName);
		if ( orDefault != null )
			cons.Remove( orDefault );
	}

	public bool IsReferencingColumn( string name )
	{
		// Uses exact == on column names, with no EqualsSimple fallback as FindColumn has.
		bool colUsedInSomeRef = ForeignKeys
		                            .Any( a => a.Columns.Any( a => a == name ) );

		return colUsedInSomeRef;
	}


	public string? DistributionPolicy { get; set; }

	/// <summary>
	/// Starts as an empty array, not null, so callers can check Length directly.
	/// </summary>
	public string[] HashDistributionColumns { get; set; } = [];

	// Clear/reset all partitioning info
	public void PartitioningClear()
	{
		// Partitioning has no other state here, so clearing means setting it back to null.
		Partitioning = null;
	}

	public Partitioning? Partitioning { get; set; }
	#endregion

	#region // #region Sql Generator Methods

	/// <summary>
	/// Requires ParentDatabase to be set, since GetSql reads db.Expanded and db.Engine. The two
	/// properties differ only in the transformDefaults flag.
	/// </summary>
	public string Definition => GetSql( ParentDatabase!, transformDefaults: false );

	/// <summary>
	/// Prettified (Formatted) output Sql of the object.
	/// </summary>
	public string SanitizedDefinition => GetSql( ParentDatabase!, transformDefaults: true );

	/// <summary>
	/// Stored as given; nothing in this class sets or reads it.
	/// </summary>
	public string? DefinitionMapped { get; set; }

	/// <summary>
	/// Output Sql of the object, for reporting.
	/// </summary>
	public string ToReport()
	{
		return SanitizedDefinition;
	}

	#endregion

	/// <summary>
	/// Produces the runtime type's full name, a colon, then Name.
	/// </summary>
	public override string ToString() => $"{base.ToString()}:{Name}";
	private string DebuggerDisplay => $"{GetType().Name}:{Name}";

	/// <summary>
	/// Writes only the column list; indexes, constraints, distribution and partitioning are not
	/// part of the output.
	/// </summary>
	public virtual string GetSql( IDatabase db, bool transformDefaults )
	{
		var eol = Environment.NewLine;
		var name = db.Expanded( Name );
		var head = "CREATE TABLE " + name + " (" + eol;

		//extra cvt those tablecols that are columntype UDT, only if they seem to be one
		cols.Where( a => a.DataType.UserTypeName.HasContent() )
		    .ForEach( a => { a.DataType.ColumnType = ColumnType.UserDefinedType; } );


		// Before this point, every column with a UserTypeName has its ColumnType set to
		// UserDefinedType. That change is made on the column objects themselves and stays after
		// the call.
		var colDdls = cols.Select( a => a.Ddl( db, transformDefaults ) );
		// With columns a and b this gives the Ddl of a, a comma and newline, then the Ddl of b.
		// With no columns, the body is empty.
		var sCols = string.Join( "," + eol, colDdls );
		// The closing parenthesis follows the last column after a space, then a newline and the
		// engine's statement delimiter.
		var ret = $"{head}{sCols} ){eol}{db.Engine.StatementDelimiter}";

		return ret;
	}
}
