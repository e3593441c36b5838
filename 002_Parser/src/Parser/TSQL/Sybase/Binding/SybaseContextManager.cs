/*
 * Keeps this dialect's store of declared objects, with a typed list per object kind and lookups by
 * fully qualified name. All of it delegates to BaseContextManager's GetObjects and
 * FindObjectConstruct, keyed by ContextType. The root constructor sets the default schema; the
 * child constructor builds from a parent manager.
 */
namespace Parser.TSQL.Sybase.Binding
{
    using Meta;
    using Parser.Base;
    using Parser.Base.Binding;
    using Parser.Base.Interfaces;

    public class SybaseContextManager : BaseContextManager
    {
        /// <summary>
        /// The root manager passes an empty string to the base constructor and then sets dbo as the
        /// default schema.
        /// </summary>
        public SybaseContextManager(ISemanticSqlEngine engine,
            IdentifierComparisonMode cmpMode) : base(engine, cmpMode,
            string.Empty)
        {
            // ReSharper disable once StringLiteralTypo
            SetDefaultSchema(@"dbo");
        }

        /// <summary>
        /// A child manager is built from its parent and does not call SetDefaultSchema itself.
        /// </summary>
        public SybaseContextManager(
            SybaseContextManager parent) : base(parent)
        {
        }

        /// <summary>
        /// Each Get returns the constructs registered under one ContextType; here CREATE TABLE
        /// statements are returned under Table.
        /// </summary>
        internal CreateTableStatement4[] GetDatabases() =>
            GetObjects<CreateTableStatement4>(ContextType.Table);

        internal CreateViewStatement3[] GetSchemas() =>
            GetObjects<CreateViewStatement3>(ContextType.View);

        internal CreateProcedureStatement[] GetTables() =>
            GetObjects<CreateProcedureStatement>(ContextType.Procedure);

        internal CreateFunctionStatement[] GetViews3() =>
            GetObjects<CreateFunctionStatement>(ContextType.Function);

        internal CreateTriggerStatement[] GetProcedures3() =>
            GetObjects<CreateTriggerStatement>(ContextType.Trigger);

        /// <summary>
        /// ALTER COLUMN constructs are stored under the Variable kind.
        /// </summary>
        internal AlterColumnStatement[] GetOtherObjects() => GetObjects<AlterColumnStatement>(ContextType.Variable);

        /// <summary>
        /// Each Find casts the base lookup to one construct type; the nullable return allows for a
        /// name with no match.
        /// </summary>
        internal CreateTableStatement4? FindDatabase(FullyQualifiedName a) =>
            (CreateTableStatement4?)FindObjectConstruct<CreateTableStatement4>(a);

        internal CreateViewStatement3? FindSchema(FullyQualifiedName a) =>
            (CreateViewStatement3?)FindObjectConstruct<CreateViewStatement3>(a);

        internal CreateProcedureStatement? FindTable3(FullyQualifiedName a) =>
            (CreateProcedureStatement?)FindObjectConstruct<CreateProcedureStatement>(a);

        internal CreateFunctionStatement? FindView3(FullyQualifiedName a) =>
            (CreateFunctionStatement?)FindObjectConstruct<CreateFunctionStatement>(a);

        internal CreateTriggerStatement? FindProcedure3(FullyQualifiedName a) =>
            (CreateTriggerStatement?)FindObjectConstruct<CreateTriggerStatement>(a);

        internal AlterColumnStatement? FindOtherObject(FullyQualifiedName a) =>
            (AlterColumnStatement?)FindObjectConstruct<AlterColumnStatement>(a);
    }
}
