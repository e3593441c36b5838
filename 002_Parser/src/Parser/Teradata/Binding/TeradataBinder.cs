/*
 * Binds each parsed statement by dispatching it from BindStatementBody to a handler that declares
 * names in the current Scope and resolves references through the recursive HandleExpression walk.
 * CREATE TABLE names and columns can also be declared earlier through BindObjectDeclarationHeader;
 * HandleTableDefinition falls back to declaring them itself when lookup fails. Scope,
 * CurrentSchema and Master are mutable state that all handlers share, and every handler that
 * enters a scope restores the previous one in a finally block. Every binder starts from one lazily
 * built, frozen master context of builtin objects. The output columns of each bound query block
 * are cached per SubqueryExpression, so views, CTEs and derived-table aliases can take their
 * column lists after their query has been bound.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.Teradata.Ast;
using Util.Extensions;

namespace Parser.Teradata.Binding;

/// <summary>
/// Teradata binder implementation for building context and resolving references.
/// </summary>
public sealed class TeradataBinder : BaseBinder
{
    /// <summary>
    /// Each parameterless binder gets its own ScopedContextManager built over the shared master
    /// context instead of using the master directly, because CreateMasterContext freezes the
    /// master.
    /// </summary>
    public TeradataBinder() : this(new ScopedContextManager(GetSharedContext()))
    {
    }

    /// <summary>
    /// Maps each bound SubqueryExpression to the output columns of its first query block.
    /// TryAddBlockReferences fills it once per query and GetCachedContexts reads it; later
    /// computations for the same key are ignored.
    /// </summary>
    private readonly Dictionary<SubqueryExpression, List<ContextInfo>> _blockReferences = new();

    /// <summary>
    /// Context must be assigned before Scope, because the scope is taken from the context; when the
    /// context has none, a new root Scope built with Engine is used instead.
    /// </summary>
    internal TeradataBinder(ScopedContextManager context)
    {
        Context = context;
        Scope = Context.Scope ?? new Scope(null, null, Engine);
    }

    /// <summary>
    /// ExecutionAndPublication runs CreateMasterContext exactly once, even when several threads
    /// construct binders at the same time, and all binders then share that single instance.
    /// </summary>
    private static readonly Lazy<ScopedContextManager> s_masterContext = new(CreateMasterContext, LazyThreadSafetyMode.ExecutionAndPublication);

    /// <summary>
    /// Teradata-specific function names that are reserved words in the parser's lexer
    /// but should be recognized as functions when followed by parentheses.
    /// </summary>
    private static readonly HashSet<string> FunctionKeywordNames = new(StringComparer.OrdinalIgnoreCase)
    {
        "ACTIVE_ROLE_CHECK",
        "ACTIVE_ROLE_COUNT",
        "ALL_ROLES_CHECK",
        "ALL_ROLES_COUNT",
        "AVG",
        "BETWEEN",
        "CAST",
        "CHARACTER_LENGTH",
        "CHARACTERS",
        "CHARS",
        "CHARACTER_SET_SERVERNAME",
        "CHARACTER_SET_RELEASE",
        "CHARACTER_SET_VERSION",
        "CHARACTER_SET_CATALOG",
        "CHARACTER_SET_NAME",
        "CLASS_CHECK",
        "COALESCE",
        "COUNT",
        "DATABASE_CHECK",
        "DATE_CHECK",
        "DATEFORM_CHECK",
        "DATABASE",
        "DEFAULT",
        "DEFAULTS",
        "EVERY",
        "EXTRACT",
        "FIRST_QUARTILE",
        "FIRST_VALUE",
        "IN",
        "INDEXTOT_CHECK",
        "IS",
        "IS_NUMBER",
        "LAG",
        "LEAD",
        "LIKE",
        "LOWER",
        "LOWERCASE_CHECK",
        "MAX",
        "MEDIAN",
        "MIN",
        "MOD",
        "NARROW_NUMBER",
        "NUMBER_CHECK",
        "NULLIF",
        "NULLIFZERO",
        "NUMERIC_CHECK",
        "NVL",
        "NVL2",
        "PCT_RANK",
        "POSITION",
        "QUANTILE",
        "RANK",
        "REALNUMERIC_CHECK",
        "RECOMPUTE",
        "RECOMPUTE_DEPENDENTS",
        "ROW_NUMBER",
        "SOME",
        "STDDEV_POP",
        "STDDEV_SAMP",
        "STDDEV",
        "SUM",
        "SYSTEM",
        "THIRD_QUARTILE",
        "TIME",
        "TRIM",
        "UPPER",
        "UPPERCASE_CHECK",
        "USER",
        "VAR_POP",
        "VAR_SAMP",
        "VARIANCE",
        "WIDTH_BUCKET",
        "XMLAGG",
        "XMLATTRIBUTES",
        "XMLCOMMENT",
        "XMLCONCAT",
        "XMLDOCUMENT",
        "XMLELEMENT",
        "XMLFOREST",
        "XMLINATTRS",
        "XMLINCOMMENT",
        "XMLINELEMENT",
        "XMLINFOREST",
        "XMLINPARSE",
        "XMLINPI",
        "XMLINROOT",
        "XMLINSERIALIZE",
        "XMLINTABLE",
        "XMLINTEXT",
        "XMLINVALUE",
        "XMLNAMESPACES",
        "XMLPARSE",
        "XMLPI",
        "XMLQUERY",
        "XMLROOT",
        "XMLSERIALIZE",
        "XMLTABLE",
        "XMLTEXT",
        "XMLVALUE",
    };

    /// <summary>
    /// The first call builds the master context; every later call returns that same object.
    /// </summary>
    internal static ScopedContextManager GetSharedContext() => s_masterContext.Value;

    /// <summary>
    /// Builds the shared root context: a semantic engine, the builtin object definitions from
    /// BuiltinContextCatalog, and a freeze of every object and then of the manager, all before the
    /// Lazy publishes it.
    /// </summary>
    private static ScopedContextManager CreateMasterContext()
    {
        var context = new ScopedContextManager(new TeradataSemanticSqlEngine(), IdentifierComparisonMode.AlwaysInsensitive);

        // Add base Teradata object definitions
        var objectDefinitions = new List<ContextInfo>();
        // The list is filled completely before anything is frozen or added to the context.
        BuiltinContextCatalog.RegisterContexts(objectDefinitions);

        // Recursively freeze all context objects and their nested members
        foreach (var obj in objectDefinitions)
        {
            obj.FreezeRecursively();
        }

        // The objects are already frozen when they are added, so no binder can see a mutable
        // builtin definition.
        context.AddObjects(objectDefinitions);
        // The manager is frozen only after AddObjects, so the builtin set is complete when it
        // becomes shared.
        context.Freeze();

        return context;
    }

    /// <summary>
    /// Declare an object from a statement together with its columns.
    /// </summary>
    public override void BindObjectDeclarationHeader(IObjectDeclaration statement)
    {
        // CurrentSchema is saved here and restored in finally, so whatever the declaration path
        // changes does not leak into later statements, even when an exception is thrown.
        var schema = CurrentSchema;

        try
        {
            // Only CREATE TABLE statements get a header here; every other declaration kind returns
            // without declaring anything.
            if (statement is not CreateTableStatement5 tableDeclaration)
            {
                // unknown or unrecognized object declaration
                return;
            }

            DeclarationHeaderForCreateTable(tableDeclaration);
        }
        finally
        {
            CurrentSchema = schema;
        }
    }

    /// <summary>
    /// DeclareObjectAndEnterScope leaves a table scope pushed, so the PopScope in finally must run
    /// on every exit path. The method returns the table info (possibly null) after attaching its
    /// column items.
    /// </summary>
    private ContextInfo? DeclarationHeaderForCreateTable(CreateTableStatement5 tableDeclaration)
    {
        var tableDefinition = DeclareObjectAndEnterScope(
            tableDeclaration.TableName,
            tableDeclaration,
            ContextType.Table);

        try
        {
            // A column item carries either one Column or a group in Columns, and both shapes are
            // flattened into one sequence. For example, an item with Column null and Columns [a,
            // b] yields a and b, and an item with Column c yields c.
            var columnDeclarations = tableDeclaration.Items
                .Where(ts => ts.GetItemType() == TableItemType.Column)
                .SelectMany(ts => ts.Column is null ? (IEnumerable<ColumnDefinitionNode3>)ts.Columns : [ts.Column]);

            foreach (var column in columnDeclarations)
            {
                // With a null table definition the column info is still created, but it is not
                // attached to anything.
                DeclareColumn(tableDefinition, column);
            }

            return tableDefinition;
        }
        finally
        {
            // Exit the table scope
            PopScope();
        }
    }

    /// <summary>
    /// Creates a Description-kind Column info from the column's name node and adds it to the table
    /// when there is one; the new info is returned in either case.
    /// </summary>
    private static ContextInfo DeclareColumn(ContextInfo? tableDefinition, ColumnDefinitionNode3 column)
    {
        var alias = new ContextInfo(column.ColumnName, ResolvedKind.Description, ContextType.Column);

        tableDefinition?.AddItem(alias);

        return alias;
    }

    // ReSharper disable once CognitiveComplexity
    public override void BindStatementBody(AstNode statementNode)
    {
        // Nodes that are not statements are ignored.
        if (statementNode is not IStatement statement)
        {
            return;
        }

        // Scope and CurrentSchema are saved so the finally block can restore them, whatever scope
        // switching the chosen handler or this method does.
        var oldScope = Scope;
        var oldSchema = CurrentSchema;

        try
        {
            // A declaring statement that already has a Scope attached is bound inside that scope.
            // It becomes Master, which later DefineReference calls use as their anchor, and its
            // schema from GetObjectSchema becomes current.
            if (statement is IObjectDeclaration master && statement.Scope is not null)
            {
                Master = master;
                Scope = statement.Scope;
                CurrentSchema = GetObjectSchema(Master);
            }

            // Statement types that no case lists fall through the switch and are left unbound.
            switch (statement)
            {
                case NoOpStatement2:
                    break;

                case CreateTableStatement5 tableDefinition:
                    HandleTableDefinition(tableDefinition);
                    break;

                case CreateViewStatement4 createView:
                    HandleCreateView(createView);
                    break;

                case MacroStatement createMacro:
                    HandleCreateMacro(createMacro);
                    break;

                case IndexStatement index:
                    HandleCreateIndex(index);
                    break;

                case Parser.TSQL.Base.AlterTableStatement alterTable:
                    HandleAlterTable(alterTable);
                    break;

                case SubquerySelectStatement select:
                    HandleSelect(select);
                    break;

                case TeradataInsertStatement insert:
                    HandleInsert(insert);
                    break;

                case TeradataUpdateStatement update:
                    HandleUpdate(update);
                    break;

                case DeleteStatement3 delete:
                    HandleDelete(delete);
                    break;

                case MergeStatement5 merge:
                    HandleMerge(merge);
                    break;

                case DropStatementNode drop:
                    HandleDrop(drop);
                    break;

                case SetStatement4 setStatement:
                    HandleSetStatement(setStatement);
                    break;

                case AlterObjectStatement alterObject:
                    HandleAlterObject(alterObject);
                    break;

                case HelpStatement2:
                case HelpStatement:
                case CollectStatisticsStatement:
                case BlockNode3:
                case TeradataBlockStatement2:
                case EmptyStatement7:
                case StatementWrapper:
                case CreateUserStatement:
                case InitiateAnalysisStatement:
                case ArrayStatement:
                case UserObjectStatement:
                case BlockStatement6:
                case StatementBlock2:
                    // Nothing special to do at this time
                    break;

                case FunctionOptions createFunction:
                    HandleCreateFunction(createFunction);
                    break;

                case RoutineStatement createProcedure:
                    HandleCreateProcedure(createProcedure);
                    break;
            }
        }
        catch (Exception ex)
        {
            _ = ex.Message;
            throw;
        }
        finally
        {
            Scope = oldScope;
            CurrentSchema = oldSchema;

            // Master is cleared only when it still refers to this statement, so a call for a
            // statement that never became Master leaves the existing Master unchanged.
            if (ReferenceEquals(Master, statement))
            {
                Master = null;
            }
        }
    }

    /// <summary>
    /// Marks the start and end names of a session option as settings. The ContextInfo instances are
    /// discarded, so any effect comes from the constructor receiving the name node. A missing
    /// option returns without marking anything.
    /// </summary>
    private static void HandleSetStatement(SetStatement4 statement)
    {
        var option = statement.SessionOption;

        if (option is null)
        {
            return;
        }

        if (option.Start is not null)
        {
            _ = new ContextInfo(option.Start, ResolvedKind.Setting, ContextType.SessionOption);
        }

        if (option.End is not null)
        {
            _ = new ContextInfo(option.End, ResolvedKind.Setting, ContextType.SessionOption);
        }
    }

    /// <summary>
    /// The select is bound first so that its output columns are cached before DeclareView asks for
    /// them through AddQueryColumns. In the reverse order, a view without an alias list would get
    /// no columns.
    /// </summary>
    private void HandleCreateView(CreateViewStatement4 statement)
    {
        if (statement.Select is not null)
        {
            HandleSubquery(statement.Select);
        }

        DeclareView(statement);
    }

    private void DeclareView(CreateViewStatement4 statement)
    {
        // The view info is assigned to the name node and then filled with columns; it is added to
        // the context last, once it is complete.
        var newInfo = new ContextInfo(FullyQualifiedName(statement.Name.FullName2),
            ResolvedKind.Description, ContextType.View, statement);

        statement.Name.AssignInfo(newInfo);

        // An explicit alias list takes precedence. CREATE VIEW v (a, b) AS SELECT x, y gives the
        // columns a and b, while the same view without the list takes x and y from the cached
        // select output.
        if (statement.Aliases.Count > 0)
        {
            foreach (var alias in statement.Aliases)
            {
                newInfo.AddItem(new ContextInfo(alias, ResolvedKind.Description, ContextType.Column));
            }
        }
        else
        {
            AddQueryColumns(newInfo, statement.Select);
        }

        Context.AddObject(newInfo);
    }

    /// <summary>
    /// Each statement in the macro body goes back through BindStatementBody, so the body gets the
    /// same dispatch as top-level statements. A null body binds nothing.
    /// </summary>
    private void HandleCreateMacro(MacroStatement statement)
    {
        if (statement.Statements is null)
        {
            return;
        }

        foreach (var child in statement.Statements)
        {
            BindStatementBody(child);
        }
    }

    /// <summary>
    /// Gives a name an Ignored info of Unknown type instead of resolving it; a null node is
    /// skipped.
    /// </summary>
    private static void DefineName(INameNode? nameNode)
    {
        if (nameNode is null)
        {
            return;
        }

        _ = new ContextInfo(nameNode, ResolvedKind.Ignored, ContextType.Unknown);
    }

    /// <summary>
    /// Option targets are only marked as ignored names, while the option arguments are bound as
    /// expressions in the current scope.
    /// </summary>
    private void HandleTableOptions(CreateTableStatement5 statement)
    {
        foreach (var option in statement.TableOptions)
        {
            DefineName(option.Target);

            foreach (var expression in option.Arguments)
            {
                HandleExpression(expression);
            }
        }
    }

    /// <summary>
    /// The function is declared in the enclosing scope before its own scope is entered, so its name
    /// is visible outside while its parameters are visible only inside. Language, external, entry,
    /// schema and assembly names are only marked as ignored.
    /// </summary>
    private void HandleCreateFunction(FunctionOptions statement)
    {
        Scope.Declare(statement.ReturnType, ContextType.Function, statement);
        DefineName(statement.LanguageName);
        DefineName(statement.ExternalName);
        DefineName(statement.EntryName);
        DefineName(statement.SchemaName);
        DefineName(statement.AssemblyName);

        Scope = Scope.Enter(statement);

        try
        {
            foreach (var parameter in statement.Parameters)
            {
                // Left is declared as the parameter and Right is only marked as ignored; a
                // parameter without Left declares nothing.
                if (parameter.Left is not null)
                {
                    Scope.Declare(parameter.Left, ContextType.Parameter, statement);
                }

                DefineName(parameter.Right);
            }

            foreach (var option in statement.Options)
            {
                DefineName(option.ColumnName);
            }

            // The CPU expression is bound inside the function scope, so it can resolve the
            // parameters declared above.
            if (statement.CpuExpression is not null)
            {
                HandleExpression(statement.CpuExpression);
            }
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Resolves the indexed table from SecondaryColumn. When it is not found, nothing in the
    /// statement is bound, its columns included. Index columns are matched by Engine comparison
    /// against that table's items, and unmatched columns are left without a reference or a log
    /// entry.
    /// </summary>
    private void HandleCreateIndex(IndexStatement statement)
    {
        var table = statement.SecondaryColumn is not null ? LookupObject(statement.SecondaryColumn) : null;

        if (table is null)
        {
            return;
        }

        // The null-forgiving operator holds because a non-null table implies that SecondaryColumn
        // was non-null.
        DefineReference(statement.SecondaryColumn!, ContextType.Table, statement, table);

        if (statement.Columns is not null)
        {
            foreach (var column in statement.Columns)
            {
                var name = column.ObjectName;

                if (name is not null)
                {
                    var item = table.Items.FirstOrDefault(c => c.Is(name.Name, Engine));

                    if (item is not null)
                    {
                        DefineReference(name, ContextType.Column, statement, item);
                    }
                }
            }
        }
    }

    /// <summary>
    /// The table must resolve by its full name through LookupObject; otherwise the statement and
    /// its actions stay unbound.
    /// </summary>
    private void HandleAlterTable(Parser.TSQL.Base.AlterTableStatement statement)
    {
        if (statement.Primary is null)
        {
            return;
        }

        var table = LookupObject(statement.Primary);

        if (table is null)
        {
            return;
        }

        DefineReference(statement.Primary, ContextType.Table, statement, table);

        if (statement.Options is null)
        {
            return;
        }

        foreach (var action in statement.Options)
        {
            HandleAlterTableAction(table, action);
        }
    }

    /// <summary>
    /// Only the column names in Values are linked, and only to items of the altered table; names
    /// that do not match are left silently unresolved.
    /// </summary>
    private void HandleAlterTableAction(ContextInfo table, AlterTableActionNode action)
    {
        if (action.Values is not null)
        {
            foreach (var column in action.Values)
            {
                var item = table.Items.FirstOrDefault(c => c.Is(column.Name, Engine));

                if (item is not null)
                {
                    DefineReference(column, ContextType.Column, action, item);
                }
            }
        }
    }

    /// <summary>
    /// The reference takes whatever type the lookup found, so dropping a view links with the View
    /// type. A name that is not found is neither linked nor logged.
    /// </summary>
    private void HandleDrop(DropStatementNode statement)
    {
        if (statement.Name is null)
        {
            return;
        }

        var info = LookupObject(statement.Name);

        if (info is not null)
        {
            DefineReference(statement.Name, info.Type, statement, info);
        }
    }

    /// <summary>
    /// Binds the table's constraints, defaults, indexes and options inside the statement's own
    /// scope. The table is looked up first, and it is declared here only when it is missing and the
    /// statement has a parent node; with no info, nothing further is bound.
    /// </summary>
    private void HandleTableDefinition(CreateTableStatement5 statement)
    {
        var oldScope = Scope;

        try
        {
            Scope = statement.Scope;

            var info = LookupObject(statement.TableName);

            if (info is null && statement.ParentNode is not null)
            {
                info = DeclarationHeaderForCreateTable(statement);
            }

            if (info is null)
            {
                return;
            }

            // Declaring the table info in the scope lets unqualified column names in CHECK and
            // DEFAULT expressions resolve, because TryResolveAgainstScope searches the items of
            // each declaration.
            Scope!.Declare(info);

            // Materialized because the columns are enumerated twice, once for their attributes and
            // once to build refInfo.
            var refColumns = statement.Items
                .Where(ts => ts.GetItemType() == TableItemType.Column)
                .SelectMany(ts => ts.Column is null ? (IEnumerable<ColumnDefinitionNode3>)ts.Columns : [ts.Column])
                .ToArray();

            foreach (var column in refColumns)
            {
                column.Constraints.ForEach(HandleColumnAttribute);
            }

            // Each column name must already carry its Info from the table declaration. The
            // resulting array is the only lookup list for constraint and index column names, so
            // those names resolve only to columns of this table.
            var refInfo = refColumns.Select(c => c.ColumnName.Info!).ToArray();

            // The null-forgiving operator assumes that every item of the TableConstraint kind
            // carries a Constraint.
            foreach (var constraint in statement.Items.Where(ts => ts.GetItemType() == TableItemType.TableConstraint)
                .Select(ts => ts.Constraint!))
            {
                HandleWithConstraints(refInfo, constraint);
            }

            if (statement.IndexOptions is not null)
            {
                foreach (var index in statement.IndexOptions)
                {
                    HandleTableIndexConstraint(refInfo, index);
                }
            }

            HandleTableOptions(statement);
        }
        finally
        {
            Scope = oldScope;
        }
    }

    /// <summary>
    /// Index column names are matched by Engine comparison against this table's columns only. The
    /// expressions in Table, namely First and each item's UpperBound, are bound in the table scope,
    /// and OtherColumn is matched in the same way as the index columns.
    /// </summary>
    private void HandleTableIndexConstraint(ContextInfo[] refInfo, TableIndexOptions index)
    {
        foreach (var column in index.Columns)
        {
            var columnInfo = refInfo.FirstOrDefault(c => c.Is(column.Name, Engine));

            if (columnInfo is not null)
            {
                DefineReference(column, ContextType.Column, index, columnInfo);
            }
        }

        var table = index.Table;

        if (table is not null)
        {
            if (table.First is not null)
            {
                HandleExpression(table.First);
            }

            foreach (var item in table.Items)
            {
                if (item.UpperBound is not null)
                {
                    HandleExpression(item.UpperBound);
                }
            }
        }

        if (index.OtherColumn is not null)
        {
            var otherInfo = refInfo.FirstOrDefault(c => c.Is(index.OtherColumn.Name, Engine));

            if (otherInfo is not null)
            {
                DefineReference(index.OtherColumn, ContextType.Column, index, otherInfo);
            }
        }
    }

    /// <summary>
    /// The constraint name is only marked as ignored. Unique and primary key constraints bind
    /// nothing further, and a check constraint binds its expression.
    /// </summary>
    private void HandleWithConstraints(ContextInfo[] refInfo, TableConstraintNode3 constraint)
    {
        DefineName(constraint.ConstraintName);

        switch (constraint.GetConstraintType())
        {
            case TableConstraintType.Unique:
            case TableConstraintType.PrimaryKey:
                break;

            case TableConstraintType.ForeignKey:
                // Local foreign key columns are matched against this table's columns and
                // referenced columns against the resolved table's items. Neither list is bound
                // when the referenced table does not resolve.
                var resolved = CheckObjectReference(constraint.ForeignKey!.Head.Expression, constraint);

                if (resolved is not null)
                {
                    foreach (var column in constraint.ForeignKey.Children)
                    {
                        var columnInfo = refInfo.FirstOrDefault(c => c.Is(column.Name, Engine));

                        if (columnInfo is not null)
                        {
                            DefineReference(column, ContextType.Column, constraint, columnInfo);
                        }
                    }

                    foreach (var column in constraint.ForeignKey.Head.Arguments)
                    {
                        var columnInfo = resolved.FindItem(column.Name);

                        if (columnInfo is not null)
                        {
                            DefineReference(column, ContextType.Column, constraint, columnInfo);
                        }
                    }
                }

                break;

            case TableConstraintType.Check:
                HandleExpression(constraint.CheckExpression);
                return;

            default:
                // Any other constraint type throws, so a new TableConstraintType member needs a
                // case here before a table that uses it can be bound.
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Central recursive walk over expressions: names go to HandleObjectName or HandleColumn,
    /// subqueries get their own scope, and composite nodes recurse into their children. Cases are
    /// tested top to bottom, so a node that matches several types goes to the first matching case;
    /// a more specific type must stay above any base type it derives from.
    /// </summary>
    private void HandleExpression(Expression? expression)
    {
        switch (expression)
        {
            case null:
                return;

            case QualifiedNameExpression objectName:
                HandleObjectName(objectName);
                return;

            case IdentifierNode identifier:
                HandleColumn(identifier);
                return;

            case TeradataParenthesizedExpression parenthesized:
                HandleExpression(parenthesized.Operand);
                return;

            case ComparisonExpression comparison:
                HandleComparisonPredicate(comparison);
                return;

            case BetweenPredicate betweenPredicate:
                HandleBetweenPredicate(betweenPredicate);
                return;

            case InPredicateNode inPredicate:
                HandleInListPredicate(inPredicate);
                return;

            case FlaggedExpression flagged:
                HandleFlaggedExpression(flagged);
                return;

            case Parser.TSQL.Base.TeradataBinaryExpression binary:
                HandleBinaryExpression(binary);
                return;

            case UnaryExpression2 unary:
                HandleUnaryExpression(unary);
                return;

            case QuantifiedInExpression quantified:
                HandleQuantifiedInExpression(quantified);
                return;

            case WrapperExpression wrapper:
                HandleExpression(wrapper.Operand);
                return;

            case SelectWrapperStatement select:
                HandleSelectWrapper(select);
                return;

            case ArgumentsNode arguments:
                HandleArguments(arguments);
                return;

            case ExpressionListPairNode2 pair:
                HandleExpressionListPair(pair);
                return;

            // A function expression whose Name is null is skipped entirely, including its
            // arguments and window.
            case ExtractFunctionExpression functionCall:
                if (functionCall.Name is not null)
                {
                    HandleFunctionCallExpression(functionCall);
                }

                return;

            case ExpressionWithList withList:
                HandleExpressionWithList(withList);
                return;

            // Every argument slot is visited in the order written; a null slot returns
            // immediately.
            case ExpressionGroup expressionGroup:
                HandleExpression(expressionGroup.Argument1);
                HandleExpression(expressionGroup.Argument4);
                HandleExpression(expressionGroup.Argument2);
                HandleExpression(expressionGroup.Argument3);
                HandleExpression(expressionGroup.Argument5);
                HandleExpression(expressionGroup.Argument6);
                HandleExpression(expressionGroup.Argument7);
                HandleExpression(expressionGroup.Argument8);
                HandleExpression(expressionGroup.Argument9);
                HandleExpression(expressionGroup.Argument10);
                return;

            case ListExpressionNode list:
                foreach (var item in list.Items)
                {
                    HandleExpression(item.Clause);
                }

                return;

            // The operand is a full subquery, so its declarations go into a child scope and
            // disappear after it is bound.
            case WrappedExpression3 wrappedQuery:
                HandleSubquery(wrappedQuery.Operand);
                return;

            case ExistsExpression exists:
                HandleSubquery(exists.Query);
                return;

            case WrappedExpression wrapped:
                HandleWrappedExpression(wrapped);
                return;

            // Literals and the other listed kinds carry no names. The default case also returns,
            // so an expression kind that no case lists is silently left unbound.
            case StringLiteral2:
            case IntegerLiteralNode:
            case FloatLiteral:
            case DateTimeLiteralExpression:
            case UnsupportedExpression2:
            case AfterTargetNode:
            case IntervalExpression2:
                return;

            default:
                return;
        }
    }

    /// <summary>
    /// Only Operand is bound; the list part of the node is not visited.
    /// </summary>
    private void HandleExpressionWithList(ExpressionWithList expression)
    {
        HandleExpression(expression.Operand);
    }

    /// <summary>
    /// Left arguments are bound first, then right arguments, then Head.
    /// </summary>
    private void HandleArguments(ArgumentsNode arguments)
    {
        foreach (var argument in arguments.LeftArguments)
        {
            HandleExpression(argument);
        }

        foreach (var argument in arguments.RightArguments)
        {
            HandleExpression(argument);
        }

        if (arguments.Head is not null)
        {
            HandleExpression(arguments.Head);
        }
    }

    /// <summary>
    /// The pair is bound in order: Left, both lists, then Right.
    /// </summary>
    private void HandleExpressionListPair(ExpressionListPairNode2 pair)
    {
        HandleExpression(pair.Left);
        Util.Extensions.IEnumerableExtensions.ForEach(pair.FirstList, HandleExpression);
        Util.Extensions.IEnumerableExtensions.ForEach(pair.SecondList, HandleExpression);
        HandleExpression(pair.Right);
    }

    private void HandleFlaggedExpression(FlaggedExpression expression)
    {
        HandleExpression(expression.Inner);
    }

    private void HandleBinaryExpression(Parser.TSQL.Base.TeradataBinaryExpression expression)
    {
        HandleExpression(expression.Left);
        HandleExpression(expression.Right);
    }

    private void HandleUnaryExpression(UnaryExpression2 expression)
    {
        HandleExpression(expression.Operand);
    }

    /// <summary>
    /// The subquery and the value list are mutually exclusive here: when Subquery is set, Values is
    /// skipped.
    /// </summary>
    private void HandleQuantifiedInExpression(QuantifiedInExpression expression)
    {
        HandleExpression(expression.TestExpression);

        if (expression.Subquery is not null)
        {
            HandleSubquery(expression.Subquery);
            return;
        }

        HandleExpressions(expression.Values);
    }

    private void HandleSelectWrapper(SelectWrapperStatement select)
    {
        HandleSubquery(select.Query);
    }

    private void HandleWrappedExpression(WrappedExpression wrapped)
    {
        if (wrapped.Inner is not null)
        {
            HandleExpression(wrapped.Inner);
        }
    }

    /// <summary>
    /// A name that is not yet resolved is looked up by full name and linked as a Function.
    /// Otherwise, an unqualified keyword-like name without info is marked as a builtin function;
    /// any other unknown name is neither linked nor logged. Arguments and the window are bound in
    /// every case. For example, COUNT(x) with no catalog entry becomes a builtin, while s.COUNT(x)
    /// does not.
    /// </summary>
    private void HandleFunctionCallExpression(ExtractFunctionExpression functionCall)
    {
        if (!functionCall.Name.IsResolved)
        {
            var info = LookupObject(functionCall.Name);

            if (info is not null)
            {
                DefineReference(functionCall.Name, ContextType.Function, functionCall, info);
            }
            else if (IsFunctionKeyword(functionCall.Name) && functionCall.Name.Info is null)
            {
                _ = new ContextInfo(functionCall.Name, ResolvedKind.BuiltinFunction, ContextType.Function);
            }
        }

        HandleExpressions(functionCall.Arguments);

        var window = functionCall.Source;

        if (window is not null)
        {
            HandleWindowFrame(window);
        }
    }

    /// <summary>
    /// Binds partition expressions, ordering keys, and the start and end values of the frame;
    /// missing bounds are skipped.
    /// </summary>
    private void HandleWindowFrame(WindowFrame2 window)
    {
        HandleExpressions(window.Partitions);

        foreach (var ordering in window.Orderings)
        {
            HandleExpression(ordering.SortKey);
        }

        var start = window.Start?.Offset;

        if (start is not null)
        {
            HandleExpression(start);
        }

        var end = window.End?.Offset;

        if (end is not null)
        {
            HandleExpression(end);
        }
    }

    /// <summary>
    /// The name is upper-cased with the invariant culture and compared for exact equality with each
    /// resolved string; a null name returns false.
    /// </summary>
    private static bool IsSpecialFunctionName(string? name)
    {
        var upper = name?.ToUpperInvariant();

        if (upper is null)
        {
            return false;
        }

        return upper == StringResolver.GetString(-322561741)
            || upper == StringResolver.GetString(-322444350)
            || upper == StringResolver.GetString(-322444482)
            || upper == StringResolver.GetString(-322443522)
            || upper == StringResolver.GetString(-322627501)
            || upper == StringResolver.GetString(-322627458)
            || upper == StringResolver.GetString(-322627480)
            || upper == StringResolver.GetString(-322561698)
            || upper == StringResolver.GetString(-322464871);
    }

    /// <summary>
    /// Only unqualified names can match, and the comparison ignores case through the set's
    /// comparer: "count" matches, "x.count" does not.
    /// </summary>
    private static bool IsFunctionKeyword(QualifiedNameExpression name)
    {
        if (!name.HasSchema())
        {
            var objectName = name.GetObjectName2();

            if (objectName is not null)
            {
                return FunctionKeywordNames.Contains(objectName);
            }
        }

        return false;
    }

    /// <summary>
    /// Unlike the quantified form, both the subquery and the value list are visited when both are
    /// present.
    /// </summary>
    private void HandleInListPredicate(InPredicateNode inListPredicate)
    {
        HandleExpression(inListPredicate.Operand);

        if (inListPredicate.Subquery is not null)
        {
            HandleSubquery(inListPredicate.Subquery);
        }

        foreach (var value in inListPredicate.Values)
        {
            HandleExpression(value);
        }
    }

    /// <summary>
    /// Each subquery gets a child scope, so its CTEs, aliases and sources stay invisible once it
    /// returns. CTEs are declared before the query block so that the block can reference them, and
    /// ORDER BY is bound last so that it can see the select aliases declared while the block was
    /// bound.
    /// </summary>
    private void HandleSubquery(SubqueryExpression? query)
    {
        if (query is null)
        {
            return;
        }

        var oldScope = Scope;
        Scope = Scope.Enter();

        try
        {
            foreach (var cte in query.Ctes)
            {
                DeclareCte(cte);
            }

            HandleQuerySpecification(query.QueryBlock);
            // The cache is built right after the first block is bound and while this subquery's
            // scope is still current. The select items then carry their infos, and an unqualified
            // wildcard expands over this query's sources only; joined queries add no output
            // columns.
            TryAddBlockReferences(query);

            foreach (var joined in query.JoinedQueries)
            {
                HandleQuerySpecification(joined.Query);
            }

            if (query.OrderBy is not null)
            {
                HandleOrderBy(query.OrderBy);
            }
        }
        finally
        {
            Scope = oldScope;
        }
    }

    /// <summary>
    /// The CTE body is bound before its name is declared, so the body cannot resolve its own name,
    /// while later CTEs and the main block can. WITH c (a) AS (SELECT x FROM t) gives c the column
    /// a; WITH c AS (SELECT x FROM t) gives it x, referencing the info of x.
    /// </summary>
    private void DeclareCte(ItemListNode cte)
    {
        HandleSubquery(cte.Tail);

        var info = Scope.Declare(cte.Head, ContextType.CTE, cte);

        if (cte.Items.Count > 0)
        {
            foreach (var column in cte.Items)
            {
                info.AddItem(new ContextInfo(column.Name, ResolvedKind.Description, ContextType.Column));
            }
        }
        else
        {
            AddQueryColumns(info, cte.Tail);
        }
    }

    /// <summary>
    /// When an INTO clause is present, only that clause is bound as a subquery and the rest of the
    /// block is skipped. FROM is handled first so that its sources exist before WHERE, GROUP BY,
    /// HAVING, QUALIFY and the select list resolve.
    /// </summary>
    private void HandleQuerySpecification(QuerySpecification2? query)
    {
        if (query is null)
        {
            return;
        }

        if (query.IntoClause is not null)
        {
            HandleSubquery(query.IntoClause);
            return;
        }

        foreach (var from in query.FromItems)
        {
            HandleFromItem(from);
        }

        if (query.Where is not null)
        {
            HandleExpression(query.Where.Expression);
        }

        if (query.GroupBy is not null)
        {
            foreach (var grouping in query.GroupBy.Columns)
            {
                HandleExpression(grouping.PrimaryExpression);
            }
        }

        if (query.HavingExpression is not null)
        {
            HandleExpression(query.HavingExpression);
        }

        if (query.Qualify is not null)
        {
            HandleExpression(query.Qualify);
        }

        foreach (var item in query.SelectItems)
        {
            HandleExpression(item.SelectExpression);

            // The alias is declared only after its own expression is bound, and only when it has
            // no info yet. Later select items, extra expressions, TOP and ORDER BY can see it;
            // WHERE, GROUP BY, HAVING and QUALIFY, which run earlier, cannot.
            if (item.Alias is not null && item.Alias.Info is null)
            {
                Scope.Declare(item.Alias, ContextType.ColumnAlias, item);
            }
        }

        foreach (var expression in query.ExtraExpressions)
        {
            HandleExpression(expression);
        }

        HandleExpression(query.TopExpression);
    }

    /// <summary>
    /// Each joined table is declared just before its ON condition is bound, so the condition sees
    /// that table and every earlier source, but not tables joined later.
    /// </summary>
    private void HandleFromItem(FromItem? from)
    {
        if (from is null)
        {
            return;
        }

        DeclareTableReference(from.Source);

        foreach (var join in from.Joins)
        {
            DeclareTableReference(join.Table);

            if (join.Condition is not null)
            {
                HandleExpression(join.Condition);
            }
        }
    }

    /// <summary>
    /// A derived table is bound as a subquery, and its alias receives the cached columns, but the
    /// method returns null for it. A named table resolves as a table, alias or CTE, falling back to
    /// a view. FROM sales s declares the alias s referencing sales; FROM sales declares the
    /// TableSource sales only when sales resolves. An alias is declared even when the name does not
    /// resolve.
    /// </summary>
    private ContextInfo? DeclareTableReference(TableReferenceNode2? table)
    {
        if (table is null)
        {
            return null;
        }

        if (table.DerivedTable is not null)
        {
            HandleSubquery(table.DerivedTable);

            if (table.Alias is not null)
            {
                var alias = Scope.Declare(table.Alias, ContextType.DatasetAlias, table);
                AddQueryColumns(alias, table.DerivedTable);
            }

            return null;
        }

        if (table.TableName is not null)
        {
            var info = CheckObjectReference(table.TableName, table) ?? CheckViewReference(table.TableName, table);

            if (table.Alias is not null)
            {
                Scope.Declare(table.Alias, ContextType.DatasetAlias, table).MakeReferenceTo(info);
            }
            else if (info is not null)
            {
                Scope.Declare(table.TableName.GetObjectName2(), ContextType.TableSource, table).MakeReferenceTo(info);
            }

            return info;
        }

        if (table.Alias is not null)
        {
            Scope.Declare(table.Alias, ContextType.DatasetAlias, table);
        }

        return null;
    }

    private void HandleOrderBy(OrderByListNode orderBy)
    {
        foreach (var item in orderBy.OrderItems)
        {
            HandleExpression(item.Expression);
        }
    }

    private void HandleSelect(SubquerySelectStatement statement)
    {
        HandleSubquery(statement.Query);
    }

    /// <summary>
    /// The target is resolved before the insert scope is entered, then declared in that scope as a
    /// TableSource. The column list is matched against the target's items, and unmatched names are
    /// left silent. Values and the source query are bound inside the insert scope, so they can see
    /// the target; with an unresolved target, the column list is skipped.
    /// </summary>
    private void HandleInsert(TeradataInsertStatement statement)
    {
        var table = CheckObjectReference(statement.TableSource, statement);
        var oldScope = Scope;
        Scope = Scope.Enter();

        try
        {
            if (table is not null)
            {
                Scope.Declare(statement.TableSource.GetObjectName2(), ContextType.TableSource, statement).MakeReferenceTo(table);

                foreach (var column in statement.InsertColumnList)
                {
                    var columnInfo = table.FindItem(column.Name);

                    if (columnInfo is not null)
                    {
                        DefineReference(column, ContextType.Column, statement, columnInfo);
                    }
                }
            }

            foreach (var value in statement.ValueExpressionList)
            {
                HandleExpression(value);
            }

            if (statement.QuerySourceNode is not null)
            {
                HandleSubquery(statement.QuerySourceNode);
            }
        }
        finally
        {
            Scope = oldScope;
        }
    }

    /// <summary>
    /// The target is declared first in a fresh scope. Assignment targets are bound as ordinary
    /// expressions, so their column names resolve against it.
    /// </summary>
    private void HandleUpdate(TeradataUpdateStatement update)
    {
        var oldScope = Scope;
        Scope = Scope.Enter();

        try
        {
            DeclareAliasedTable(update.Table);

            foreach (var assignment in update.Assignments)
            {
                HandleExpression(assignment.Target);

                if (assignment.Value is not null)
                {
                    HandleExpression(assignment.Value);
                }
            }

            if (update.Where is not null)
            {
                HandleExpression(update.Where.Expression);
            }
        }
        finally
        {
            Scope = oldScope;
        }
    }

    /// <summary>
    /// Same shape as an update without assignments: the aliased target is declared in a fresh scope
    /// and then the WHERE condition is bound.
    /// </summary>
    private void HandleDelete(DeleteStatement3 deleteTable)
    {
        var oldScope = Scope;
        Scope = Scope.Enter();

        try
        {
            DeclareAliasedTable(deleteTable.Table);

            if (deleteTable.Where is not null)
            {
                HandleExpression(deleteTable.Where.Expression);
            }
        }
        finally
        {
            Scope = oldScope;
        }
    }

    /// <summary>
    /// Only GRANT and REVOKE are bound. A target that is not found is marked as ignored rather than
    /// logged, and the grantee names are always marked as ignored.
    /// </summary>
    private void HandleAlterObject(AlterObjectStatement statement)
    {
        if (statement.GetOtherKind() is not (OtherStatementKind.Grant or OtherStatementKind.Revoke))
        {
            return;
        }

        var target = statement.Target;

        if (target is not null && !target.IsResolved)
        {
            var info = LookupObject(target);

            if (info is not null)
            {
                DefineReference(target, info.Type, statement, info);
            }
            else
            {
                DefineUnresolvedName(target);
            }
        }

        foreach (var name in statement.Names)
        {
            DefineUnresolvedName(name);
        }
    }

    /// <summary>
    /// Unlike DefineName, this leaves an already resolved name untouched.
    /// </summary>
    private static void DefineUnresolvedName(INameNode? name)
    {
        if (name is not null && !name.IsResolved)
        {
            _ = new ContextInfo(name, ResolvedKind.Ignored, ContextType.Unknown);
        }
    }

    /// <summary>
    /// Target and source are both declared in the merge scope before the ON condition. In each WHEN
    /// clause, the names in Joins are matched against the target's items only. The target is null
    /// for a derived table or an unresolved name, and Joins is skipped then.
    /// </summary>
    private void HandleMerge(MergeStatement5 merge)
    {
        var oldScope = Scope;
        Scope = Scope.Enter();

        try
        {
            var target = DeclareTableReference(merge.Target);
            DeclareTableReference(merge.Source);

            if (merge.Condition is not null)
            {
                HandleExpression(merge.Condition);
            }

            foreach (var clause in merge.WhenClauses)
            {
                foreach (var assignment in clause.Columns)
                {
                    HandleExpression(assignment.Target);
                    HandleExpression(assignment.Value);
                }

                if (target is not null)
                {
                    foreach (var column in clause.Joins)
                    {
                        var columnInfo = target.FindItem(column.Name);

                        if (columnInfo is not null)
                        {
                            DefineReference(column, ContextType.Column, clause, columnInfo);
                        }
                    }
                }

                foreach (var expression in clause.Expressions)
                {
                    HandleExpression(expression);
                }
            }
        }
        finally
        {
            Scope = oldScope;
        }
    }

    /// <summary>
    /// A null node or a missing name declares nothing. With an alias, the alias is declared even
    /// when the table does not resolve; without one, the table name is declared only when it
    /// resolves.
    /// </summary>
    private void DeclareAliasedTable(AliasDeclaration? table)
    {
        if (table?.AliasName is null)
        {
            return;
        }

        var info = CheckObjectReference(table.AliasName, table);

        if (table.AliasValue is not null)
        {
            Scope.Declare(table.AliasValue, ContextType.DatasetAlias, table).MakeReferenceTo(info);
            return;
        }

        if (info is not null)
        {
            Scope.Declare(table.AliasName.GetObjectName2(), ContextType.TableSource, table).MakeReferenceTo(info);
        }
    }

    private void HandleBetweenPredicate(BetweenPredicate betweenPredicate)
    {
        HandleExpression(betweenPredicate.TestExpression);
        HandleExpression(betweenPredicate.LowerBound);
        HandleExpression(betweenPredicate.UpperBound);
    }

    private void HandleComparisonPredicate(ComparisonExpression predicate)
    {
        HandleExpression(predicate.Left);
        HandleExpression(predicate.Right);
    }

    /// <summary>
    /// Only constraints, defaults and the character set name carry anything to bind; the other
    /// listed kinds hold no names. An unlisted kind throws, so a new ColumnAttributeType member
    /// needs a case here.
    /// </summary>
    private void HandleColumnAttribute(ColumnDefinition3 attribute)
    {
        switch (attribute.AttributeType())
        {
            case ColumnAttributeType.Constraint:
                DefineName(attribute.ConstraintName);

                if (attribute.CheckExpression is not null)
                {
                    HandleExpression(attribute.CheckExpression);
                }

                return;

            case ColumnAttributeType.Default:
            case ColumnAttributeType.WithDefault:
                if (attribute.DefaultExpression is not null)
                {
                    HandleExpression(attribute.DefaultExpression);
                }

                return;

            case ColumnAttributeType.CharacterSet:
                if (attribute.CharacterSetName is not null)
                {
                    _ = new ContextInfo(attribute.CharacterSetName, ResolvedKind.Ignored, ContextType.Unknown);
                }

                return;

            case ColumnAttributeType.Uppercase:
            case ColumnAttributeType.CaseSpecific:
            case ColumnAttributeType.Generated:
            case ColumnAttributeType.NotCaseSpecific:
            case ColumnAttributeType.Format:
            case ColumnAttributeType.Title:
            case ColumnAttributeType.Named:
            case ColumnAttributeType.NotNull:
            case ColumnAttributeType.Null:
            case ColumnAttributeType.NoCompress:
            case ColumnAttributeType.Compress:
            case ColumnAttributeType.CompressUsing:
            case ColumnAttributeType.AutoCompress:
            case ColumnAttributeType.NoAutoCompress:
            case ColumnAttributeType.InlineLength:
            case ColumnAttributeType.StorageFormat:
            case ColumnAttributeType.CompressAllBut:
            case ColumnAttributeType.Identity:
            case ColumnAttributeType.Collate:
            case ColumnAttributeType.AsTemporal:
                return;

            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322626670),
                    $"{StringResolver.GetString(-322626679)}{attribute.AttributeType()}");
        }
    }

    /// <summary>
    /// Replaces Context with a new manager built over the current one. The cast throws when Context
    /// is not a ScopedContextManager, and nothing here restores the previous manager.
    /// </summary>
    public override void EnterChildContext()
    {
        Context = new ScopedContextManager((ScopedContextManager)Context);
    }

    /// <summary>
    /// Looks up by full name through FindObject alone, without consulting the scope chain.
    /// </summary>
    private ContextInfo? LookupObject(QualifiedNameExpression reference)
    {
        return FindObject(reference.FullName2);
    }

    /// <summary>
    /// Resolves in three steps. First, a scope entry that is a table, dataset alias or CTE is
    /// linked. Next, the object is resolved as a Table and kept only when it really is one. Last, a
    /// scoped info of type Table or CTE is linked. Views are never returned here, which is why
    /// DeclareTableReference falls back to CheckViewReference.
    /// </summary>
    private ContextInfo? CheckObjectReference(QualifiedNameExpression reference, AstNode? anchor)
    {
        var info = Scope?.Find(reference);

        if (info is { Type: ContextType.Table or ContextType.DatasetAlias or ContextType.CTE })
        {
            DefineReference(reference, info.Type, anchor, info);
            return info;
        }

        var resolved = ResolveObjectReference(reference, ContextType.Table, anchor, false);

        if (resolved is { Type: ContextType.Table })
        {
            return resolved;
        }

        info = FindScopedInfo(reference.FullName2);

        if (info == null)
        {
            return null;
        }

        if (info.Type is ContextType.Table or ContextType.CTE)
        {
            DefineReference(reference, info.Type, anchor, info);
            return info;
        }

        return null;
    }

    private ContextInfo? CheckViewReference(QualifiedNameExpression reference, AstNode? anchor)
    {
        return ResolveObjectReference(reference, ContextType.View, anchor, false);
    }

    private ContextInfo? CheckProcedureReference(QualifiedNameExpression reference, AstNode? anchor)
    {
        return ResolveObjectReference(reference, ContextType.Procedure, anchor, false);
    }

    private ContextInfo? CheckFunctionReference(QualifiedNameExpression reference, AstNode? anchor)
    {
        return ResolveObjectReference(reference, ContextType.Function, anchor, false);
    }

    private ContextInfo? CheckMacroReference(QualifiedNameExpression reference, AstNode? anchor)
    {
        return ResolveObjectReference(reference, ContextType.MacroName, anchor, false);
    }

    private ContextInfo? CheckTriggerReference(QualifiedNameExpression reference, AstNode? anchor)
    {
        return ResolveObjectReference(reference, ContextType.TriggerName, anchor, false);
    }

    private void HandleObjectNames(IEnumerable<QualifiedNameExpression> names)
    {
        names.ForEach(n => HandleObjectName(n));
    }

    private void HandleColumns(IEnumerable<IdentifierNode> propertyNames)
    {
        propertyNames.ForEach(n => HandleColumn(n));
    }

    private void HandleExpressions(IEnumerable<Expression> expressions)
    {
        expressions.ForEach(n => HandleExpression(n));
    }

    /// <summary>
    /// Handles single-part names that begin with a colon. All leading colons are trimmed and the
    /// scopes are searched from innermost outward; the first matching declaration wins, with no
    /// ambiguity check. For example, ":total" links to a "total" parameter declared in a procedure
    /// scope, and "a.:b" or "total" return false.
    /// </summary>
    private bool CheckForSyntheticAlias(INameNode column)
    {
        var fqn = column.FullName2;

        if (fqn.HasParent() || !fqn.Name.StartsWith(':'))
        {
            return false;
        }

        var simpleName = fqn.WithName(fqn.Name.TrimStart(':'));

        for (var s = Scope; s != null; s = s.Parent)
        {
            foreach (var c in s.Declarations)
            {
                if (!c.Is(simpleName, Engine))
                {
                    continue;
                }

                DefineReference(column, c.Type, Master, c);
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// Resolves a qualified name expression and logs it when nothing matches. Names that are
    /// already resolved are skipped, and wildcards inside select items are marked and stop the
    /// resolution.
    /// </summary>
    private void HandleObjectName(QualifiedNameExpression? objectName)
    {
        if (objectName is null || objectName.IsResolved)
        {
            return;
        }

        if (HandleStarReference(objectName))
        {
            // nothing else to do because this was a star reference in a select item
            return;
        }

        if (objectName.HasSchema())
        {
            // A full-name match gets its info assigned directly, without DefineReference.
            var info = FindInfo(objectName.FullName2);

            if (info is not null)
            {
                objectName.AssignInfo(info);
                return;
            }

            // For a.b, b is looked up alone and accepted only when it is declared as a
            // TableSource.
            info = FindInfoIgnoringParent(objectName.FullName2.Name);

            if (info is { Type: ContextType.TableSource })
            {
                DefineReference(objectName, info.Type, info.Construct, info);
                return;
            }

            if (HandleStarReference(objectName))
            {
                return;
            }

            FindAndCheckObjectOrParentReference(objectName);
        }
        else
        {
            if (CheckForSyntheticAlias(objectName))
            {
                return;
            }

            // Walk ALL scopes in the stack (each scope's Find only checks its current level)
            for (var scope = Scope; scope != null; scope = scope.Parent)
            {
                // The first scope that yields any match decides the result, even an ambiguous one,
                // so outer scopes are searched only when the inner scope has no match at all.
                if (TryResolveAgainstScope(objectName, scope))
                {
                    return;
                }
            }

            // An unqualified x is next tried as DefaultSchema.x.
            var schemaObj = FindObject(objectName.FullName2.WithParent(DefaultSchema));

            if (schemaObj is not null)
            {
                DefineReference(objectName, schemaObj.Type, schemaObj.Construct, schemaObj);
                return;
            }

            if (!objectName.HasSchema() &&
                IsSpecialFunctionName(objectName.GetObjectName2()))
            {
                _ = new ContextInfo(objectName,
                    ResolvedKind.Type,
                    ContextType.Function);
                return;
            }

            // If this is a missing automatically qualified column, don't register an unknown reference
            if (LogMissingAutomaticallyQualifiedColumn(objectName))
            {
                return;
            }

            LogUnknown(objectName.FullName2, objectName, InvalidReferenceType.Column);
        }
    }

    /// <summary>
    /// Bare identifiers are tried against synthetic aliases, then the current scope's Find, then
    /// each scope's declarations and their items from innermost outward, and then the special
    /// function names; only after all of these is the name logged as unknown.
    /// </summary>
    private void HandleColumn(IdentifierNode? columnName)
    {
        if (columnName is null)
        {
            return;
        }

        if (CheckForSyntheticAlias(columnName))
        {
            return;
        }

        var found = Scope.Find(columnName.Name);

        if (found is not null)
        {
            DefineReference(columnName, ContextType.Unknown, Master, found);
            return;
        }

        for (var scope = Scope; scope != null; scope = scope.Parent)
        {
            if (TryResolveAgainstScope(columnName, scope))
            {
                return;
            }
        }

        if (IsSpecialFunctionName(columnName.Name))
        {
            _ = new ContextInfo(columnName, ResolvedKind.Type, ContextType.Function);
            return;
        }

        LogUnknown(new FullyQualifiedName(columnName.Name, false), columnName, InvalidReferenceType.Column);
    }

    /// <summary>
    /// Collects matches within one scope. A declaration matches when its own name equals the full
    /// name, and an item of a declaration matches when its name equals the last part and, for a
    /// qualified name, the declaration matches the qualifier from ShiftedRight. With aliases s (id,
    /// amt) and c (id, name), "amt" matches s.amt, "s.id" matches once, and "id" matches twice and
    /// is logged as ambiguous.
    /// </summary>
    private bool TryResolveAgainstScope(INameNode lhs, Scope scope)
    {
        var fqn = lhs.FullName2;
        var matches = new List<ContextInfo>();

        foreach (var currentScope in scope.Declarations)
        {
            if (currentScope.Is(fqn, Engine))
            {
                matches.Add(currentScope);
                continue;
            }

            if (fqn.HasParent() && !currentScope.Is(fqn.ShiftedRight(), Engine))
            {
                continue;
            }

            var item = currentScope.FindItem(fqn.Name);

            if (item is null)
            {
                continue;
            }

            // Items that require qualification are matched only by qualified names.
            if (item.QualificationRequiredInReferences(true) && !fqn.HasParent())
            {
                continue;
            }

            matches.Add(item);
        }

        switch (matches.Count)
        {
            case 0: return false;
            case 1:
                DefineReference(lhs, matches[0].Type, Master, matches[0]);
                return true;

            default:
                // Only the first two matches are compared. When one of them references the other,
                // they are the same object seen through an alias, and the match holding the
                // reference is used.
                var firstMatch = matches[0];
                var secondMatch = matches[1];

                // Check if they are the same resolver
                if (ReferenceEquals(firstMatch.ReferenceTo, secondMatch))
                {
                    DefineReference(lhs, firstMatch.Type, Master, firstMatch);
                    return true;
                }

                if (ReferenceEquals(secondMatch.ReferenceTo, firstMatch))
                {
                    DefineReference(lhs, secondMatch.Type, Master, secondMatch);
                    return true;
                }

                // Otherwise, we have two distinct non-alias resolvers.
                // Check if one of them is an alias declaration that is valid ONLY within the ORDER BY clause.
                var anchorNode = (AstNode)lhs;
                var preferredAlias = ResolveOrderByAliasPreference(matches, anchorNode);

                if (preferredAlias is not null)
                {
                    DefineReference(lhs, preferredAlias.Type, Master, preferredAlias);
                    return true;
                }

                // After logging the ambiguity, true is still returned, which ends the scope walk
                // so the same name is not also logged as unknown.
                LogAmbiguous(fqn, anchorNode, InvalidReferenceType.Column, matches);
                return true;
        }
    }

    /// <summary>
    /// Applies only to exactly two matches of different types whose anchor's parent is a
    /// ConditionalNode; the ColumnAlias match is then preferred. For SELECT amt AS total FROM t
    /// ORDER BY total, where t also has a total column, the alias is chosen.
    /// </summary>
    private static ContextInfo? ResolveOrderByAliasPreference(List<ContextInfo> matches, AstNode anchorNode)
    {
        if (matches.Count != 2)
        {
            return null;
        }

        var first = matches[0];
        var second = matches[1];

        if (first.Type == second.Type)
        {
            return null;
        }

        var isOrderByContext = anchorNode.ParentNode is ConditionalNode;

        if (!isOrderByContext)
        {
            return null;
        }

        // Check if one of them is an alias declaration that is valid ONLY within the ORDER BY clause.
        if (first.Type == ContextType.ColumnAlias)
        {
            return first;
        }

        return second.Type == ContextType.ColumnAlias ? second : null;
    }

    /// <summary>
    /// A name is treated as a wildcard when its last part equals the resolved string. Parents are
    /// walked up to the enclosing Statement, and only a wildcard inside a SelectItemNode is marked
    /// and returns true; anywhere else, resolution continues.
    /// </summary>
    private static bool HandleStarReference(QualifiedNameExpression name)
    {
        if (name.GetObjectName2() != StringResolver.GetString(-322505900))
        {
            return false;
        }

        for (AstNode? node = name.ParentNode; node is not Statement && node is not null; node = node.ParentNode)
        {
            if (node is SelectItemNode)
            {
                _ = new ContextInfo(name, ResolvedKind.Wildcard, ContextType.ColumnReference);
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// Resolves a.b by looking up the qualifier a and then b among its items. A qualifier that is a
    /// dataset alias without such an item is logged under the alias's own name plus b; every other
    /// miss is logged under the full name.
    /// </summary>
    private void FindAndCheckObjectOrParentReference(QualifiedNameExpression unknown)
    {
        var fqn = unknown.FullName2;
        var objectFqn = fqn.ShiftedRight();

        // Column aliases are skipped here, so a select alias cannot stand in as the qualifier of a
        // column.
        var originalExcept = Scope.FindExceptColumnAlias(objectFqn);

        if (originalExcept is null && !objectFqn.HasParent())
        {
            // The fallback is used only for a single-part qualifier that matched nothing else, and
            // this time column aliases are included.
            var foundOriginal = Scope.Find(objectFqn)?.FindItem(fqn.Name);

            if (foundOriginal is not null)
            {
                DefineReference(unknown, ContextType.ColumnReference, Master, foundOriginal);
                return;
            }
        }

        if (originalExcept is not null)
        {
            var column = originalExcept.FindItem(fqn.Name);

            if (column is not null)
            {
                // Parent records the qualifier the column was reached through.
                DefineReference(unknown, ContextType.ColumnReference, Master, column).Parent = originalExcept;
                return;
            }

            if (originalExcept is { Type: ContextType.DatasetAlias })
            {
                var dataset = originalExcept.NameNode;

                if (dataset is null)
                {
                    // A dataset alias declaration is expected to always keep its name node.
                    throw new Exception("Expected NameNode to be non-null");
                }

                LogUnknown(dataset.FullName2.AddChild(fqn.Name), unknown, InvalidReferenceType.Column);
                return;
            }
        }

        LogUnknown(fqn, unknown, InvalidReferenceType.Column);
    }

    /// <summary>
    /// Returns null both for a null query and for a query whose columns were never cached.
    /// </summary>
    internal IReadOnlyList<ContextInfo>? GetCachedContexts(SubqueryExpression? query)
    {
        if (query == null || !_blockReferences.TryGetValue(query, out var refs))
        {
            return null;
        }

        return refs;
    }

    /// <summary>
    /// The first computation wins; later calls for the same query return without changing the
    /// cache.
    /// </summary>
    private void TryAddBlockReferences(SubqueryExpression? query)
    {
        if (query == null || _blockReferences.ContainsKey(query))
        {
            return;
        }

        _blockReferences[query] = BlockReferences(query.QueryBlock);
    }

    /// <summary>
    /// Builds a block's output columns. A block with an INTO clause copies the already cached
    /// columns of that clause, which HandleQuerySpecification bound earlier. Wildcard select items
    /// expand into the source columns, and every other item contributes at most one named column.
    /// </summary>
    private List<ContextInfo> BlockReferences(QuerySpecification2? query)
    {
        var list = new List<ContextInfo>();

        if (query == null)
        {
            return list;
        }

        if (query.IntoClause != null)
        {
            var cached = GetCachedContexts(query.IntoClause);

            if (cached == null)
            {
                return list;
            }

            return ToSimpleList(cached);
        }

        foreach (var item in query.SelectItems)
        {
            if (item?.SelectExpression is QualifiedNameExpression name &&
                name.GetObjectName2() == StringResolver.GetString(-322505900))
            {
                // An unqualified wildcard expands every dataset alias and table source in the
                // current scope, while a qualified one such as s followed by the wildcard expands
                // only s.
                list.AddRange(ExpandStar(name));
            }
            else
            {
                var column = ToSelectColumn(item);

                if (column != null)
                {
                    list.Add(column);
                }
            }
        }

        return list;
    }

    /// <summary>
    /// Columns are copied through ToSimpleList, so the target gets its own Column infos, each
    /// referencing the cached originals. When nothing is cached, no items are added.
    /// </summary>
    private void AddQueryColumns(ContextInfo target, SubqueryExpression? query)
    {
        var columns = GetCachedContexts(query);

        if (columns != null)
        {
            target.AddItems(ToSimpleList(columns));
        }
    }

    private static ContextInfo? ToSelectColumn(SelectItemNode? item)
    {
        if (item == null)
        {
            return null;
        }

        // The column name comes from the alias, else from the last part of a qualified name, else
        // from a bare identifier. SELECT a + b therefore yields no column, while SELECT a + b AS c
        // yields c.
        var name = item.Alias?.Name ?? item.SelectExpression switch
        {
            QualifiedNameExpression objectName => objectName.GetObjectName2(),
            IdentifierNode identifier => identifier.Name,
            _ => null
        };

        if (string.IsNullOrEmpty(name) || name == StringResolver.GetString(-322505900))
        {
            return null;
        }

        // A plain name, even inside nested parentheses, makes the output column reference the info
        // the name resolved to; other expressions get no reference.
        var source = SourceInfoOf(item.SelectExpression);
        var result = new ContextInfo(name, ResolvedKind.Description, ContextType.Column);

        if (source != null)
        {
            result.MakeReferenceTo(source);
        }

        return result;
    }

    private static ContextInfo? SourceInfoOf(Expression? expression)
    {
        return expression switch
        {
            QualifiedNameExpression objectName => objectName.Info,
            IdentifierNode identifier => identifier.Info,
            TeradataParenthesizedExpression parenthesized => SourceInfoOf(parenthesized.Operand),
            _ => null
        };
    }

    private List<ContextInfo> ExpandStar(QualifiedNameExpression name)
    {
        if (!name.HasSchema())
        {
            return ExpandAllSources();
        }

        return ExpandSource(FindStarSource(name));
    }

    /// <summary>
    /// A declaration that is not a column alias is preferred; otherwise any declaration with that
    /// name is used.
    /// </summary>
    private ContextInfo? FindStarSource(QualifiedNameExpression name)
    {
        var parent = name.FullName2.ShiftedRight();
        return Scope.FindExceptColumnAlias(parent) ?? Scope.Find(parent);
    }

    private List<ContextInfo> ExpandAllSources()
    {
        var list = new List<ContextInfo>();

        foreach (var declaration in Scope.Declarations)
        {
            if (declaration.Type is ContextType.DatasetAlias or ContextType.TableSource)
            {
                list.AddRange(ExpandSource(declaration));
            }
        }

        return list;
    }

    /// <summary>
    /// Follows EndReference when it is set, so an alias expands the columns of the object it
    /// finally refers to. A null source yields an empty list.
    /// </summary>
    private static List<ContextInfo> ExpandSource(ContextInfo? source)
    {
        var list = new List<ContextInfo>();

        if (source == null)
        {
            return list;
        }

        foreach (var item in (source.EndReference ?? source).Items)
        {
            list.Add(ToSimple(item));
        }

        return list;
    }

    private static List<ContextInfo> ToSimpleList(IReadOnlyList<ContextInfo> source)
    {
        var list = new List<ContextInfo>(source.Count);

        foreach (var item in source)
        {
            list.Add(ToSimple(item));
        }

        return list;
    }

    /// <summary>
    /// Creates a Description-kind Column with the source's simple name that references the source.
    /// </summary>
    static ContextInfo ToSimple(ContextInfo source)
    {
        var result = new ContextInfo(source.Name.Name, ResolvedKind.Description, ContextType.Column);
        result.MakeReferenceTo(source);
        return result;
    }

    /// <summary>
    /// The procedure is declared in the enclosing scope through its Schema node before the
    /// procedure scope is entered, so parameters are visible only inside the procedure. Options
    /// without an Identifier declare nothing, and PopScope in finally unwinds the scope.
    /// </summary>
    private void HandleCreateProcedure(RoutineStatement statement)
    {
        Scope.Declare(statement.Schema, ContextType.Procedure, statement);
        Scope = Scope.Enter(statement);

        try
        {
            foreach (var parameter in statement.Options)
            {
                if (parameter.Identifier is not null)
                {
                    Scope.Declare(parameter.Identifier, ContextType.Parameter, statement);
                }
            }

            if (statement.Body is not null)
            {
                HandleProcedureStatement(statement.Body);
            }
        }
        finally
        {
            PopScope();
        }
    }

    /// <summary>
    /// Walks a procedure body: blocks and loops declare labels, variables and cursors, closing
    /// labels and call targets are resolved as names through HandleColumn, and any statement type
    /// that no case lists goes to BindStatementBody with the procedure's scope chain still current.
    /// </summary>
    private void HandleProcedureStatement(Statement statement)
    {
        switch (statement)
        {
            case TwoPartStatement block:
                // A compound block gets its own scope, so its labels and declarations disappear
                // after it ends.
                Scope = Scope.Enter(block);

                try
                {
                    if (block.Left is not null)
                    {
                        Scope.Declare(block.Left, ContextType.Label, block);
                    }

                    // All variables, cursors and conditions of the block are declared before any
                    // child statement is bound, so a statement can use a name declared later in
                    // the same block.
                    DeclareBlockItems(block);

                    foreach (var child in block.Statements)
                    {
                        HandleProcedureStatement(child);
                    }

                    if (block.Right is not null)
                    {
                        // The closing label is resolved as a name and so finds the label declared
                        // at the top of this block.
                        HandleColumn(block.Right);
                    }
                }
                finally
                {
                    PopScope();
                }

                break;

            case StatementBlockNode2 declarations:
                // The names were already declared by DeclareBlockItems; only the default
                // expressions are bound here.
                foreach (var declaration in declarations.Statements)
                {
                    if (declaration.Argument is not null)
                    {
                        HandleExpression(declaration.Argument);
                    }
                }

                break;

            case TeradataTripleStatement cursor:
                // The cursor name was declared by DeclareBlockItems; only the statement in Middle
                // is bound here.
                if (cursor.Middle is not null)
                {
                    HandleProcedureStatement(cursor.Middle);
                }

                break;

            case HandlerStatement handler:
                if (handler.Body is not null)
                {
                    HandleProcedureStatement(handler.Body);
                }

                break;

            case AssignmentStatement4:
                break;

            // Unlike the top-level SetStatement4 case, which only marks session option names, this
            // form binds SecondaryValue as a name and PrimaryValue and Values as expressions.
            case SetStatement4 setStatement:
                if (setStatement.SecondaryValue is not null)
                {
                    HandleObjectName(setStatement.SecondaryValue);
                }

                if (setStatement.PrimaryValue is not null)
                {
                    HandleExpression(setStatement.PrimaryValue);
                }

                foreach (var value in setStatement.Values)
                {
                    HandleExpression(value);
                }

                break;

            case StatementBlock2 caseStatement:
                // No new scope is entered: the condition, the statements, each clause's condition
                // and statements, and the handlers are all bound in the enclosing scope.
                HandleExpression(caseStatement.Condition);

                foreach (var child in caseStatement.Statements)
                {
                    HandleProcedureStatement(child);
                }

                foreach (var clause in caseStatement.Clauses)
                {
                    HandleExpression(clause.Condition);

                    foreach (var child in clause.Statements)
                    {
                        HandleProcedureStatement(child);
                    }
                }

                foreach (var handler in caseStatement.Handlers)
                {
                    HandleProcedureStatement(handler);
                }

                break;

            case ConditionalStatement6 loop:
                // The loop label is declared in the enclosing scope, since no scope is entered,
                // and it stays visible after the loop ends; ElseBranch is resolved as the closing
                // label.
                if (loop.Condition is not null)
                {
                    Scope.Declare(loop.Condition, ContextType.Label, loop);
                }

                HandleExpression(loop.Expression);

                foreach (var child in loop.Statements)
                {
                    HandleProcedureStatement(child);
                }

                if (loop.ElseBranch is not null)
                {
                    HandleColumn(loop.ElseBranch);
                }

                break;

            case ConditionalStatement conditional:
                if (conditional.TrueBranch is not null)
                {
                    Scope.Declare(conditional.TrueBranch, ContextType.Label, conditional);
                }

                // The label is declared before the branches are bound, but Condition is bound
                // after them.
                foreach (var child in conditional.Branches)
                {
                    HandleProcedureStatement(child);
                }

                HandleExpression(conditional.Condition);

                if (conditional.FalseBranch is not null)
                {
                    HandleColumn(conditional.FalseBranch);
                }

                break;

            case TryCatchStatement labeled:
                if (labeled.TryBlock is not null)
                {
                    Scope.Declare(labeled.TryBlock, ContextType.Label, labeled);
                }

                foreach (var child in labeled.BodyStatements)
                {
                    HandleProcedureStatement(child);
                }

                if (labeled.CatchBlock is not null)
                {
                    HandleColumn(labeled.CatchBlock);
                }

                break;

            case TeradataWrapperStatement wrapper:
                HandleColumn(wrapper.Inner);
                break;

            case RoutineBodyStatement routineBody:
                HandleColumn(routineBody.Body);
                break;

            // The loop gets its own scope, in which the label, cursor and variable names are
            // declared before the cursor statement and the body are bound, so both can reference
            // them. OrderClause is resolved last, as the closing label.
            case Parser.Db2.Ast.TeradataBlockStatement forLoop:
                Scope = Scope.Enter(forLoop);

                try
                {
                    if (forLoop.ColumnClause is not null)
                    {
                        Scope.Declare(forLoop.ColumnClause, ContextType.Label, forLoop);
                    }

                    if (forLoop.GroupClause is not null)
                    {
                        Scope.Declare(forLoop.GroupClause, ContextType.Cursor, forLoop);
                    }

                    Scope.Declare(forLoop.WhereClause, ContextType.Variable, forLoop);

                    if (forLoop.HavingStatement is not null)
                    {
                        HandleProcedureStatement(forLoop.HavingStatement);
                    }

                    foreach (var child in forLoop.Statements)
                    {
                        HandleProcedureStatement(child);
                    }

                    if (forLoop.OrderClause is not null)
                    {
                        HandleColumn(forLoop.OrderClause);
                    }
                }
                finally
                {
                    PopScope();
                }

                break;

            case TeradataCallStatement call:
                // The call target is resolved like a column, so an unresolved target is logged as
                // an unknown column.
                HandleColumn(call.Target);

                foreach (var argument in call.Arguments)
                {
                    HandleExpression(argument);
                }

                break;

            case AssignmentListStatement assignmentList:
                HandleColumn(assignmentList.Target);

                foreach (var item in assignmentList.Items)
                {
                    HandleColumn(item);
                }

                break;

            case ResultWrapperStatement result:
                HandleColumn(result.WrappedNode);
                break;

            default:
                BindStatementBody(statement);
                break;
        }
    }

    /// <summary>
    /// Only the block's direct children are declared here; nested blocks declare their own items in
    /// their own scopes. Each declaration statement declares its Elements with a single Declare
    /// call.
    /// </summary>
    private void DeclareBlockItems(TwoPartStatement block)
    {
        foreach (var statement in block.Statements)
        {
            switch (statement)
            {
                case StatementBlockNode2 declarations:
                    foreach (var declaration in declarations.Statements)
                    {
                        Scope.Declare(declaration.Elements, ContextType.Variable, declarations);
                    }

                    break;

                case TeradataTripleStatement cursor:
                    Scope.Declare(cursor.Head, ContextType.Cursor, cursor);
                    break;

                case AssignmentStatement4 condition:
                    Scope.Declare(condition.Name, ContextType.Condition, condition);
                    break;
            }
        }
    }
}
