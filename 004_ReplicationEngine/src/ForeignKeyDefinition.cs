/// <summary>
/// Represents metadata and configuration details for a foreign key relationship between tables.
/// </summary>
/// <remarks>This class encapsulates the definition of a foreign key, including source and target table names,
/// column mappings, and actions to be taken on referenced rows during updates or deletes.</remarks>
/// <param name="name">The name of the foreign key relationship.</param>
public sealed class ForeignKeyDefinition(Meta.QualifiedName name)
{
	/// <summary>
	/// Gets the name associated with this instance.
	/// </summary>
	public Meta.QualifiedName Name { get; init; } = name;

	/// <summary>
	/// Gets or sets the name of the foreign key in the target database.
	/// </summary>
	public Meta.QualifiedName TargetName { get; set; }

	/// <summary>
	/// Gets or sets the name of the foreign table associated with this instance.
	/// </summary>
	public Meta.QualifiedName ForeignTableName { get; set; }

	/// <summary>
	/// Gets or sets the name of the foreign table in the target database.
	/// </summary>
	public Meta.QualifiedName TargetForeignTableName { get; set; }

	/// <summary>
	/// Gets or sets whether this instance is selected.
	/// </summary>
	public bool IsSelected { get; set; } = true;

	/// <summary>
	/// Gets or sets a value indicating whether the relationship is self-referencing.
	/// </summary>
	/// <remarks>A self-referencing relationship exists when an entity has a relationship to itself, such as a
	/// hierarchical or recursive structure. Set this property to configure or query if the relationship is defined on the
	/// same entity.</remarks>
	public bool IsSelfReferencing { get; set; }

	/// <summary>
	/// Gets or sets the collection of target column names.
	/// </summary>
	public string[] TargetColumns { get; set; }

	/// <summary>
	/// Gets or sets the collection of target foreign column names.
	/// </summary>
	public string[] TargetForeignColumns { get; set; }

	/// <summary>
	/// Gets or sets the collection of source column names.
	/// </summary>
	public string[] SourceColumns { get; set; }

	/// <summary>
	/// Gets or sets the collection of source foreign column names.
	/// </summary>
	public string[] SourceForeignColumns { get; set; }

	/// <summary>
	/// Gets or sets the action to perform when updating the primary key of referenced rows in a target database table.
	/// </summary>
	public Meta.Model.ForeignKeyAction TargetForeignKeyUpdateAction { get; set; }

	/// <summary>
	/// Gets or sets the action to perform when deleting referenced rows in a target database table.
	/// </summary>
	public Meta.Model.ForeignKeyAction TargetForeignKeyDeleteAction { get; set; }

	/// <summary>
	/// Creates a new <see cref="Meta.Model.Constraint"/> that mirrors this <see cref="ForeignKeyDefinition"/> configuration using the specified table.
	/// </summary>
	/// <param name="table">The table to which the constraint applies.</param>
	/// <returns>A new constraint instance representing this foreign key metadata.</returns>
	public Meta.Model.Constraint ToConstraint(Meta.Model.Table table)
	{
		// The constraint is named after the target foreign key and attached to the given table's
		// name. The type passed here is replaced by ForeignKey below, after the column pairs have
		// been added.
		Meta.Model.Constraint result = new Meta.Model.Constraint(TargetName.Name, table.Name, Meta.Model.ConstraintType.PrimaryKey);
		// TargetColumns and TargetForeignColumns are paired by index. Given [OrderId, LineNo] and
		// [Id, No], the pairs added are (OrderId, Id) and (LineNo, No). If TargetForeignColumns is
		// shorter, indexing throws IndexOutOfRangeException; its extra entries are ignored. A null
		// TargetColumns throws NullReferenceException.
		for (int i = 0; i < TargetColumns.Length; i++)
		{
			result.AddFkColumn(TargetColumns[i], TargetForeignColumns[i]);
		}
		// Only the target-side values are copied into the constraint. The source column names,
		// IsSelected and IsSelfReferencing are not read by this method.
		result.Type = Meta.Model.ConstraintType.ForeignKey;
		// The referenced table and the update and delete actions are set after the type, taken as
		// stored for the target database.
		result.ForeignTableName = TargetForeignTableName;
		result.UpdateAction = TargetForeignKeyUpdateAction;
		result.DeleteAction = TargetForeignKeyDeleteAction;
		return result;
	}
}
