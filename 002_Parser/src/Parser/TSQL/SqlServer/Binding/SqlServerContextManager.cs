/*
 * Provides a SQL Server context manager that sets a fixed default schema when a root instance is
 * created. Each Get method lists the constructs registered under one ContextType, and each Find
 * method returns the construct of one type for a name.
 */
namespace Parser.TSQL.SqlServer.Binding;

using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;

public class SqlServerContextManager : BaseContextManager
{
	public SqlServerContextManager(ISemanticSqlEngine engine, IdentifierComparisonMode cmpMode)
		: base(engine, cmpMode, string.Empty)
	{
		// The base is given an empty string first, and the fixed default schema is set afterwards.
		SetDefaultSchema(StringResolver.GetString(-322566374));
	}

	/// <summary>
	/// A child manager is built from its parent and does not set the schema again.
	/// </summary>
	public SqlServerContextManager(SqlServerContextManager parent) : base(parent) { }

	/// <summary>
	/// Follow the bodies rather than the names: for example, GetDatabases lists
	/// CreateTableStatement7 objects registered as Table, and GetTables2 lists views.
	/// </summary>
	internal CreateTableStatement7[] GetDatabases() => GetObjects<CreateTableStatement7>(ContextType.Table);

	internal CreateViewStatement3[] GetTables2() => GetObjects<CreateViewStatement3>(ContextType.View);

	internal CreateProcedureStatement[] GetViews2() => GetObjects<CreateProcedureStatement>(ContextType.Procedure);

	internal CreateFunctionStatement[] GetProcedures2() => GetObjects<CreateFunctionStatement>(ContextType.Function);

	internal CreateTriggerStatement[] GetFunctions2() => GetObjects<CreateTriggerStatement>(ContextType.Trigger);

	internal CreateTypeNode[] GetSequences() => GetObjects<CreateTypeNode>(ContextType.Type);

	/// <summary>
	/// Find methods select by construct type only and do not filter on a ContextType.
	/// </summary>
	internal CreateTableStatement7 FindDatabase(FullyQualifiedName name) => FindObjectConstruct<CreateTableStatement7>(name);

	internal CreateViewStatement3 FindTable2(FullyQualifiedName name) => FindObjectConstruct<CreateViewStatement3>(name);

	internal CreateProcedureStatement FindView2(FullyQualifiedName name) => FindObjectConstruct<CreateProcedureStatement>(name);

	internal CreateFunctionStatement FindProcedure2(FullyQualifiedName name) => FindObjectConstruct<CreateFunctionStatement>(name);

	internal CreateTriggerStatement FindFunction2(FullyQualifiedName name) => FindObjectConstruct<CreateTriggerStatement>(name);

	internal CreateTypeNode FindSequence(FullyQualifiedName name) => FindObjectConstruct<CreateTypeNode>(name);
}
