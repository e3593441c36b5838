/*
 * Holds one table to seed: its source name and optional target name, row count, columns and
 * constraints.
 */
using System.Collections.Generic;
using System.Linq;

namespace Meta.Seeder;

public class SeederTable
{
	#region fields

	private QualifiedName name;
	private readonly IReadOnlyList<SeederTableContraints> constraints;
	private readonly IReadOnlyList<SeederTableColumn> columns;
	private int count;
	private readonly int keysCount;
	private QualifiedName targetName;

	#endregion
	#region ctor

	public SeederTable(QualifiedName name, int count, IReadOnlyList<SeederTableColumn> columns, List<SeederTableContraints> constraints)
	{
		this.name = name;
		this.constraints = constraints;
		this.columns = columns;
		this.count = count;
		// KeysCount is computed once, from the columns flagged IsKeyOrIncrementing, and is not
		// recalculated.
		this.keysCount = columns.Count(v => v.IsKeyOrIncrementing);
	}

	#endregion
	#region properties
	public QualifiedName Name
	{
		get => name;
		set { name = value; }
	}
	/// <summary>
	/// When TargetName is null, loading and identity reset fall back to Name.
	/// </summary>
	public QualifiedName TargetName
	{
		get => targetName;
		set { targetName = value; }
	}

	public IReadOnlyList<SeederTableContraints> Constraints => constraints;
	public IReadOnlyList<SeederTableColumn> Columns => columns;
	/// <summary>
	/// Count caps how many rows SeedRecord.AdvanceRow serves, even if the columns hold more values.
	/// </summary>
	public int Count
	{
		get => count;
		set { count = value; }
	}

	public int KeysCount
	{
		get => keysCount;
	}

	#endregion
}
