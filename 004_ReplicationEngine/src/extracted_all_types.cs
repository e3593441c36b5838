/*
 * Holds four value-like data classes and one static helper for migrating a user-defined data type.
 * DdlStatement, DatabaseSnapshot, ObjectReference and SqlFormatOptions share one pattern: private
 * fields, member-wise equality gated by an EqualityContract type check, a matching hash, a
 * labelled ToString built from ResourceStrings fragments, and a shallow Clone through a protected
 * copy constructor. UserDataTypeMigrator resolves the target name of a user data type, builds drop
 * and create DDL for the current database, and runs them in that order through ExecuteDdlAsync.
 * Any execution failure goes to the executor's log, and the caller always receives
 * ResultTuple.Success.
 */
using Meta.Model;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Util;
using Util.Extensions;


/// <summary>
/// Mutable holder for one DDL operation, its enabled flag and its script text; all three fields are
/// read by Equals and GetHashCode, so changing any of them after the object is used as a dictionary
/// key or set member breaks lookups.
/// </summary>
public sealed class DdlStatement : System.IEquatable<DdlStatement>
{
	private global::ReplicationEngine.WorkItems.Metadata.DdlType operation;

	private bool isEnabled;

	private string scriptText;

	/// <summary>
	/// Copy constructor behind Clone; it copies the three fields one by one, and scriptText is a
	/// string reference, so the clone shares it.
	/// </summary>
	protected DdlStatement(DdlStatement a)
	{
		operation = a.operation;
		isEnabled = a.isEnabled;
		scriptText = a.scriptText;
	}

	public DdlStatement()
	{
	}

	/// <summary>
	/// Returns the exact runtime type used by Equals and GetHashCode; because the class is sealed
	/// this is always typeof(DdlStatement), so the contract check never rejects another
	/// DdlStatement.
	/// </summary>
	protected global::System.Type EqualityContract() => typeof(DdlStatement);

	public global::ReplicationEngine.WorkItems.Metadata.DdlType GetOperation() => operation;

	public void SetOperation(global::ReplicationEngine.WorkItems.Metadata.DdlType a)
	{
		operation = a;
	}

	public bool GetIsEnabled() => isEnabled;

	public void SetIsEnabled(bool a)
	{
		isEnabled = a;
	}

	public string GetScriptText() => scriptText;

	public void SetScriptText(string a)
	{
		scriptText = a;
	}

	/// <summary>
	/// Output is the ResourceStrings prefix, a separator fragment, the labelled members, a space
	/// and a closing brace. PrintMembers always returns true, so the space is always written.
	/// </summary>
	public override string ToString()
	{
		global::System.Text.StringBuilder a = new global::System.Text.StringBuilder(ResourceStrings.GetString(-1948838919));
		a.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(a))
		{
			a.Append(' ');
		}

		a.Append('}');
		return a.ToString();
	}

	/// <summary>
	/// Appends each member as a ResourceStrings label followed by its value, in declaration order.
	/// A null scriptText is appended as nothing, because it goes through the object overload.
	/// </summary>
	protected bool PrintMembers(global::System.Text.StringBuilder a)
	{
		// Throws InsufficientExecutionStackException instead of overflowing the stack if member
		// ToString calls recurse deeply.
		global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		a.Append(ResourceStrings.GetString(-1948797240));
		a.Append(GetOperation().ToString());
		a.Append(ResourceStrings.GetString(-1948797191));
		a.Append(GetIsEnabled().ToString());
		a.Append(ResourceStrings.GetString(-1948797211));
		a.Append((object)GetScriptText());
		return true;
	}

	public static bool operator !=(DdlStatement a, DdlStatement b) => !(a == b);

	/// <summary>
	/// Reference equality short-circuits first, so two nulls compare equal; a null left operand
	/// with a non-null right returns false without calling Equals.
	/// </summary>
	public static bool operator ==(DdlStatement a, DdlStatement b) => (object)a == b || ((object)a != null && a.Equals(b));

	/// <summary>
	/// Folds fields left to right: the running hash is multiplied by -1521134295 and the next
	/// field's default-comparer hash is added. It starts from the contract type and then takes
	/// operation, isEnabled and scriptText, so field order changes the result.
	/// </summary>
	public override int GetHashCode() => (((global::System.Collections.Generic.EqualityComparer<global::System.Type>.Default.GetHashCode(EqualityContract()) * -1521134295) + global::System.Collections.Generic.EqualityComparer<global::ReplicationEngine.WorkItems.Metadata.DdlType>.Default.GetHashCode(operation)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<bool>.Default.GetHashCode(isEnabled)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(scriptText);

	public override bool Equals(object a) => Equals(a as DdlStatement);

	/// <summary>
	/// Equal only when the other instance is non-null, has the same contract type, and every field
	/// matches by its default comparer; scriptText is compared by ordinal string equality.
	/// </summary>
	public bool Equals(DdlStatement a) => (object)this == a || ((object)a != null && EqualityContract() == a.EqualityContract() && global::System.Collections.Generic.EqualityComparer<global::ReplicationEngine.WorkItems.Metadata.DdlType>.Default.Equals(operation, a.operation) && global::System.Collections.Generic.EqualityComparer<bool>.Default.Equals(isEnabled, a.isEnabled) && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(scriptText, a.scriptText));

	public DdlStatement Clone() => new DdlStatement(this);
}
/// <summary>
/// Mutable snapshot of one database's metadata: name, completeness flag, section, five model
/// arrays, options and extras. Equality and hashing use the default comparer for each field, and
/// for the array fields that comparer goes by reference. Two snapshots holding different arrays
/// with identical contents are therefore unequal.
/// </summary>
public sealed class DatabaseSnapshot : System.IEquatable<DatabaseSnapshot>
{
	private string databaseName;

	private bool isComplete;

	private global::ReplicationEngine.WorkItems.Metadata.MetadataSection section;

	private global::MetaAdapter.Base.Model.SchemaModel[] schemas;

	private global::MetaAdapter.Base.Model.UserDataTypeModel[] userDataTypes;

	private global::MetaAdapter.Base.Model.SequenceModel[] sequences;

	private global::MetaAdapter.Base.Model.TableModel[] tables;

	private global::MetaAdapter.Base.Model.IndexInfoModel[] indexes;

	private global::MetaAdapter.Base.Model.FkInfoModel[] foreignKeys;

	private TableReference2 options;

	private MetadataKey extras;

	/// <summary>
	/// Shallow copy: the five arrays and the options and extras objects are shared with the source,
	/// so editing an element of a clone's array also changes the original.
	/// </summary>
	protected DatabaseSnapshot(DatabaseSnapshot a)
	{
		databaseName = a.databaseName;
		isComplete = a.isComplete;
		section = a.section;
		schemas = a.schemas;
		userDataTypes = a.userDataTypes;
		sequences = a.sequences;
		tables = a.tables;
		indexes = a.indexes;
		foreignKeys = a.foreignKeys;
		options = a.options;
		extras = a.extras;
	}

	public DatabaseSnapshot()
	{
	}

	protected global::System.Type EqualityContract() => typeof(DatabaseSnapshot);

	public string GetDatabaseName() => databaseName;

	public void SetDatabaseName(string a)
	{
		databaseName = a;
	}

	public bool GetIsComplete() => isComplete;

	public void SetIsComplete(bool a)
	{
		isComplete = a;
	}

	public global::ReplicationEngine.WorkItems.Metadata.MetadataSection GetSection() => section;

	public void SetSection(global::ReplicationEngine.WorkItems.Metadata.MetadataSection a)
	{
		section = a;
	}

	public global::MetaAdapter.Base.Model.SchemaModel[] GetSchemas() => schemas;

	public void SetSchemas(global::MetaAdapter.Base.Model.SchemaModel[] a)
	{
		schemas = a;
	}

	public global::MetaAdapter.Base.Model.UserDataTypeModel[] GetUserDataTypes() => userDataTypes;

	public void SetUserDataTypes(global::MetaAdapter.Base.Model.UserDataTypeModel[] a)
	{
		userDataTypes = a;
	}

	public global::MetaAdapter.Base.Model.SequenceModel[] GetSequences() => sequences;

	public void SetSequences(global::MetaAdapter.Base.Model.SequenceModel[] a)
	{
		sequences = a;
	}

	public global::MetaAdapter.Base.Model.TableModel[] GetTables() => tables;

	public void SetTables(global::MetaAdapter.Base.Model.TableModel[] a)
	{
		tables = a;
	}

	public global::MetaAdapter.Base.Model.IndexInfoModel[] GetIndexes() => indexes;

	public void SetIndexes(global::MetaAdapter.Base.Model.IndexInfoModel[] a)
	{
		indexes = a;
	}

	public global::MetaAdapter.Base.Model.FkInfoModel[] GetForeignKeys() => foreignKeys;

	public void SetForeignKeys(global::MetaAdapter.Base.Model.FkInfoModel[] a)
	{
		foreignKeys = a;
	}

	public TableReference2 GetOptions() => options;

	public void SetOptions(TableReference2 a)
	{
		options = a;
	}

	public MetadataKey GetExtras() => extras;

	public void SetExtras(MetadataKey a)
	{
		extras = a;
	}

	/// <summary>
	/// Same layout as the other ToString methods here, with a different ResourceStrings prefix;
	/// array members print through their object ToString, which shows the array type, not its
	/// elements.
	/// </summary>
	public override string ToString()
	{
		global::System.Text.StringBuilder a = new global::System.Text.StringBuilder(ResourceStrings.GetString(-1948797944));
		a.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(a))
		{
			a.Append(' ');
		}

		a.Append('}');
		return a.ToString();
	}

	protected bool PrintMembers(global::System.Text.StringBuilder a)
	{
		global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		a.Append(ResourceStrings.GetString(-1948797904));
		a.Append((object)GetDatabaseName());
		a.Append(ResourceStrings.GetString(-1948797191));
		a.Append(GetIsComplete().ToString());
		a.Append(ResourceStrings.GetString(-1948797473));
		a.Append(GetSection().ToString());
		a.Append(ResourceStrings.GetString(-1948797494));
		a.Append((object)GetSchemas());
		a.Append(ResourceStrings.GetString(-1948797451));
		a.Append((object)GetUserDataTypes());
		a.Append(ResourceStrings.GetString(-1948797538));
		a.Append((object)GetSequences());
		a.Append(ResourceStrings.GetString(-1948797557));
		a.Append((object)GetTables());
		a.Append(ResourceStrings.GetString(-1948797515));
		a.Append((object)GetIndexes());
		a.Append(ResourceStrings.GetString(-1948797533));
		a.Append((object)GetForeignKeys());
		a.Append(ResourceStrings.GetString(-1948797618));
		a.Append((object)GetOptions());
		a.Append(ResourceStrings.GetString(-1948797591));
		a.Append((object)GetExtras());
		return true;
	}

	public static bool operator !=(DatabaseSnapshot a, DatabaseSnapshot b) => !(a == b);

	public static bool operator ==(DatabaseSnapshot a, DatabaseSnapshot b) => (object)a == b || ((object)a != null && a.Equals(b));

	/// <summary>
	/// Same multiply-and-add fold as the other classes, over all eleven fields in declaration
	/// order; array fields contribute their reference hash, so the value stays stable while the
	/// same arrays are held.
	/// </summary>
	public override int GetHashCode() => (((((((((((global::System.Collections.Generic.EqualityComparer<global::System.Type>.Default.GetHashCode(EqualityContract()) * -1521134295) + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(databaseName)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<bool>.Default.GetHashCode(isComplete)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::ReplicationEngine.WorkItems.Metadata.MetadataSection>.Default.GetHashCode(section)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.SchemaModel[]>.Default.GetHashCode(schemas)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.UserDataTypeModel[]>.Default.GetHashCode(userDataTypes)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.SequenceModel[]>.Default.GetHashCode(sequences)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.TableModel[]>.Default.GetHashCode(tables)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.IndexInfoModel[]>.Default.GetHashCode(indexes)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.FkInfoModel[]>.Default.GetHashCode(foreignKeys)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<TableReference2>.Default.GetHashCode(options)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<MetadataKey>.Default.GetHashCode(extras);

	public override bool Equals(object a) => Equals(a as DatabaseSnapshot);

	/// <summary>
	/// Field-by-field comparison in declaration order, stopping at the first mismatch; arrays,
	/// options and extras are compared with their default comparers.
	/// </summary>
	public bool Equals(DatabaseSnapshot a) => (object)this == a || ((object)a != null && EqualityContract() == a.EqualityContract() && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(databaseName, a.databaseName) && global::System.Collections.Generic.EqualityComparer<bool>.Default.Equals(isComplete, a.isComplete) && global::System.Collections.Generic.EqualityComparer<global::ReplicationEngine.WorkItems.Metadata.MetadataSection>.Default.Equals(section, a.section) && global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.SchemaModel[]>.Default.Equals(schemas, a.schemas) && global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.UserDataTypeModel[]>.Default.Equals(userDataTypes, a.userDataTypes) && global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.SequenceModel[]>.Default.Equals(sequences, a.sequences) && global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.TableModel[]>.Default.Equals(tables, a.tables) && global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.IndexInfoModel[]>.Default.Equals(indexes, a.indexes) && global::System.Collections.Generic.EqualityComparer<global::MetaAdapter.Base.Model.FkInfoModel[]>.Default.Equals(foreignKeys, a.foreignKeys) && global::System.Collections.Generic.EqualityComparer<TableReference2>.Default.Equals(options, a.options) && global::System.Collections.Generic.EqualityComparer<MetadataKey>.Default.Equals(extras, a.extras));

	public DatabaseSnapshot Clone() => new DatabaseSnapshot(this);
}
/// <summary>
/// Reference from one qualified name to another, with a description and an engine type; the engine
/// is fixed at initialization, and the names and description stay mutable through their setters.
/// </summary>
public sealed class ObjectReference : System.IEquatable<ObjectReference>
{
	/// <summary>
	/// Readonly backing field for Engine; it can be assigned only in a constructor or through the
	/// Engine init accessor.
	/// </summary>
	private readonly global::Meta.EngineType engine;

	private global::Meta.QualifiedName primaryName;

	private string description;

	private global::Meta.QualifiedName secondaryName;

	/// <summary>
	/// SetsRequiredMembers lets Clone call this constructor without an object initializer that sets
	/// Engine, because the engine is copied from the source here.
	/// </summary>
	[global::System.Diagnostics.CodeAnalysis.SetsRequiredMembers]
	protected ObjectReference(ObjectReference a)
	{
		engine = a.engine;
		primaryName = a.primaryName;
		description = a.description;
		secondaryName = a.secondaryName;
	}

	public ObjectReference()
	{
	}

	protected global::System.Type EqualityContract() => typeof(ObjectReference);

	/// <summary>
	/// Required init-only property: a plain new ObjectReference() must set Engine in its object
	/// initializer or it will not compile.
	/// </summary>
	public required global::Meta.EngineType Engine
	{
		get { return engine; }
		init { engine = value; }
	}

	public global::Meta.QualifiedName GetPrimaryName() => primaryName;

	public void SetPrimaryName(global::Meta.QualifiedName a)
	{
		primaryName = a;
	}

	public string GetDescription() => description;

	public void SetDescription(string a)
	{
		description = a;
	}

	public global::Meta.QualifiedName GetSecondaryName() => secondaryName;

	public void SetSecondaryName(global::Meta.QualifiedName a)
	{
		secondaryName = a;
	}

	public override string ToString()
	{
		global::System.Text.StringBuilder a = new global::System.Text.StringBuilder(ResourceStrings.GetString(-1948836968));
		a.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(a))
		{
			a.Append(' ');
		}

		a.Append('}');
		return a.ToString();
	}

	/// <summary>
	/// Engine is written first, then the primary name, description and secondary name; null names
	/// or description add no text after their labels.
	/// </summary>
	protected bool PrintMembers(global::System.Text.StringBuilder a)
	{
		global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		a.Append(ResourceStrings.GetString(-1948836931));
		a.Append(Engine.ToString());
		a.Append(ResourceStrings.GetString(-1948842641));
		a.Append((object)GetPrimaryName());
		a.Append(ResourceStrings.GetString(-1948836951));
		a.Append((object)GetDescription());
		a.Append(ResourceStrings.GetString(-1948837051));
		a.Append((object)GetSecondaryName());
		return true;
	}

	public static bool operator !=(ObjectReference a, ObjectReference b) => !(a == b);

	public static bool operator ==(ObjectReference a, ObjectReference b) => (object)a == b || ((object)a != null && a.Equals(b));

	/// <summary>
	/// Hash folds the contract type, engine, primary name, description and secondary name in that
	/// order, using the same multiplier as the other classes.
	/// </summary>
	public override int GetHashCode() => ((((global::System.Collections.Generic.EqualityComparer<global::System.Type>.Default.GetHashCode(EqualityContract()) * -1521134295) + global::System.Collections.Generic.EqualityComparer<global::Meta.EngineType>.Default.GetHashCode(engine)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::Meta.QualifiedName>.Default.GetHashCode(primaryName)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(description)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<global::Meta.QualifiedName>.Default.GetHashCode(secondaryName);

	public override bool Equals(object a) => Equals(a as ObjectReference);

	public bool Equals(ObjectReference a) => (object)this == a || ((object)a != null && EqualityContract() == a.EqualityContract() && global::System.Collections.Generic.EqualityComparer<global::Meta.EngineType>.Default.Equals(engine, a.engine) && global::System.Collections.Generic.EqualityComparer<global::Meta.QualifiedName>.Default.Equals(primaryName, a.primaryName) && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(description, a.description) && global::System.Collections.Generic.EqualityComparer<global::Meta.QualifiedName>.Default.Equals(secondaryName, a.secondaryName));

	public ObjectReference Clone() => new ObjectReference(this);
}
/// <summary>
/// Immutable formatting options: every field is readonly and set only through init accessors or the
/// copy constructor, so instances can be shared and Clone yields an equal object.
/// </summary>
public sealed class SqlFormatOptions : System.IEquatable<SqlFormatOptions>
{
	private readonly bool isEnabled;

	private readonly string format;

	private readonly string fallbackFormat;

	/// <summary>
	/// Marked SetsRequiredMembers so Clone can build a copy without restating the required
	/// IsEnabled and Format.
	/// </summary>
	[global::System.Diagnostics.CodeAnalysis.SetsRequiredMembers]
	protected SqlFormatOptions(SqlFormatOptions a)
	{
		isEnabled = a.isEnabled;
		format = a.format;
		fallbackFormat = a.fallbackFormat;
	}

	public SqlFormatOptions()
	{
	}

	protected global::System.Type EqualityContract() => typeof(SqlFormatOptions);

	/// <summary>
	/// IsEnabled and Format are required at creation; FallbackFormat below is optional and stays
	/// null when not set.
	/// </summary>
	public required bool IsEnabled
	{
		get { return isEnabled; }
		init { isEnabled = value; }
	}

	public required string Format
	{
		get { return format; }
		init { format = value; }
	}

	public string FallbackFormat
	{
		get { return fallbackFormat; }
		init { fallbackFormat = value; }
	}

	public override string ToString()
	{
		global::System.Text.StringBuilder a = new global::System.Text.StringBuilder(ResourceStrings.GetString(-1948839636));
		a.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(a))
		{
			a.Append(' ');
		}

		a.Append('}');
		return a.ToString();
	}

	protected bool PrintMembers(global::System.Text.StringBuilder a)
	{
		global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		a.Append(ResourceStrings.GetString(-1948838188));
		a.Append(IsEnabled.ToString());
		a.Append(ResourceStrings.GetString(-1948797885));
		a.Append((object)Format);
		a.Append(ResourceStrings.GetString(-1948797923));
		a.Append((object)FallbackFormat);
		return true;
	}

	public static bool operator !=(SqlFormatOptions a, SqlFormatOptions b) => !(a == b);

	public static bool operator ==(SqlFormatOptions a, SqlFormatOptions b) => (object)a == b || ((object)a != null && a.Equals(b));

	/// <summary>
	/// Combines the contract type with isEnabled, format and fallbackFormat; two options that
	/// differ only in FallbackFormat hash and compare as different.
	/// </summary>
	public override int GetHashCode() => (((global::System.Collections.Generic.EqualityComparer<global::System.Type>.Default.GetHashCode(EqualityContract()) * -1521134295) + global::System.Collections.Generic.EqualityComparer<bool>.Default.GetHashCode(isEnabled)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(format)) * -1521134295 + global::System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(fallbackFormat);

	public override bool Equals(object a) => Equals(a as SqlFormatOptions);

	public bool Equals(SqlFormatOptions a) => (object)this == a || ((object)a != null && EqualityContract() == a.EqualityContract() && global::System.Collections.Generic.EqualityComparer<bool>.Default.Equals(isEnabled, a.isEnabled) && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(format, a.format) && global::System.Collections.Generic.EqualityComparer<string>.Default.Equals(fallbackFormat, a.fallbackFormat));

	public SqlFormatOptions Clone() => new SqlFormatOptions(this);
}
/// <summary>
/// Recreates one user data type in the current database by dropping and then creating it, and
/// writes any failure to the executor's log.
/// </summary>
internal static class UserDataTypeMigrator
{
	/// <summary>
	/// Reports success in every path, so a caller cannot learn of a failed drop or create from the
	/// return value. writer is not read in this method.
	/// </summary>
	public static async Task<ResultTuple> MigrateUserDataTypeAsync(WorkItemExecutor executor, UserDataTypeRef typeRef, NameOptions options, ChangeWriter writer)
	{
		// Direct cast: a GetUserDataType result of another type throws InvalidCastException here,
		// before anything is logged or run.
		var type = (UserDataType)typeRef.UserDataType;
		// A type whose SystemType holds its default value is logged by name and skipped, and no
		// DDL is built for it.
		if (type.SystemType == default)
		{
			executor.LogMessage($"{ResourceStrings.GetString(-1948840479)}{type.Name}{ResourceStrings.GetString(-1948805368)}", null);
			return ResultTuple.Success;
		}

		// Applies the configured casing mode to the name before the schema remapping below, so
		// that comparison sees the cased parent.
		var typeName = executor.CurrentDatabase.ApplyCasing(type.Name, options.GetCasingMode());
		// Only the first database returned by GetDatabases supplies the default schema to compare
		// with; the parent is swapped only when it matches that schema.
		if (StringExtensions.EqualsSimple(typeName.Parent, executor.GetDatabases().First().DefaultSchema))
		{
			// Example: if the first database's default schema is src, the cased name src.T and the
			// current database's default schema dst give dst.T. Any other parent, such as other.T,
			// is kept as it is.
			typeName = typeName.WithParent(executor.CurrentDatabase.DefaultSchema);
		}

		// Both scripts are built before anything runs, so a type that cannot be created is never
		// dropped.
		string dropSql = executor.CurrentDatabase.UserDataTypeDdlDrop(type, typeName);
		string createSql = executor.CurrentDatabase.UserDataTypeDdlCreate(type, typeName);
		// If either script is null or whitespace, nothing is executed and the method reports
		// success.
		if (StringExtensions.IsNullOrWhiteSpace(dropSql) || StringExtensions.IsNullOrWhiteSpace(createSql))
		{
			return ResultTuple.Success;
		}

		// Drop runs first; when it does not report Ok, the failure is logged and create is
		// skipped, so the existing type is left as it was.
		var result = await ExecuteDdlAsync(executor, options, dropSql);
		if (!result.Ok)
		{
			ReportFailure(executor, type, result);
			return ResultTuple.Success;
		}

		// Create runs only after a successful drop; a failure here is logged, and the type may
		// then be absent from the target database.
		result = await ExecuteDdlAsync(executor, options, createSql);
		if (result.Failed)
		{
			ReportFailure(executor, type, result);
		}

		return ResultTuple.Success;
	}

	/// <summary>
	/// Logs the SQL text, then runs it unless GetAllowEmpty is set; every statement is therefore
	/// logged even when it is never executed.
	/// </summary>
	private static async Task<ResultTuple> ExecuteDdlAsync(WorkItemExecutor executor, NameOptions options, string sql)
	{
		// Records the statement with both counts set to zero, since no rows are counted for DDL.
		executor.LogRecordCount(sql, 0, 0);
		// When GetAllowEmpty returns true, the statement is not sent to the database and success
		// is returned straight away.
		if (options.GetAllowEmpty())
		{
			return ResultTuple.Success;
		}

		// The outcome of ExecuteSqlSafeAsync, with GetMaxLength passed through, goes back to
		// MigrateUserDataTypeAsync unchanged and is read there through Ok or Failed.
		return await executor.CurrentDatabase.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
	}

	/// <summary>
	/// Writes one log entry: a ResourceStrings prefix, the type name, a suffix, a line break, and
	/// then the ErrorMessage of the failed result.
	/// </summary>
	private static void ReportFailure(WorkItemExecutor executor, UserDataType type, ResultTuple result)
	{
		executor.LogMessage($"{ResourceStrings.GetString(-1948840518)}{type.Name}{ResourceStrings.GetString(-1948805368)}{Environment.NewLine}{result.ErrorMessage}", null);
	}
}
