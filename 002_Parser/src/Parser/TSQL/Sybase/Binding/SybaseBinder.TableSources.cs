/*
 * Binds names in Sybase T-SQL syntax trees. It walks each table source, declares aliases,
 * variables and derived columns as contexts in the current Scope, and links each declared context
 * to its definition with MakeReferenceTo so that column lookups can follow or copy the parent's
 * Items. BindTableSource dispatches on the source kind. Pivot and unpivot call back into it for
 * their inner source first, so the inner alias and its columns exist before they are read. Header
 * binding saves and restores CurrentSchema for every declaration, and body binders switch Scope to
 * the statement's own scope. Static helpers serve position queries and dependency listing over
 * already-bound trees.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Meta;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.Base.Binding;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Sybase.Ast;

namespace Parser.TSQL.Sybase.Binding
{
    public partial class SybaseBinder : BaseBinder
    {
        #region Binding

        /// <summary>
        /// A null source binds nothing. Each known TableSourceType goes to its own binder, and any
        /// other value throws ArgumentOutOfRangeException, so a new source kind needs a case here
        /// before it can be bound.
        /// </summary>
        private void BindTableSource(TableSourceNode aNode)
        {
            if (aNode == null)
                return;

            switch (aNode.GetSourceType())
            {
                case TableSourceType.TableNameAlias:
                    BindTableAlias(aNode.TableReference);
                    break;
                case TableSourceType.Rowset:
                    BindRowset(aNode.OptionClause);
                    break;
                case TableSourceType.FullTextSearchFunction:
                    BindFullTextSearch(aNode.JoinHints);
                    break;
                case TableSourceType.UserDefinedFunction:
                    BindFunctionSource(aNode.PivotClause);
                    break;
                case TableSourceType.OpenJson:
                    BindOpenJson(aNode.TailClause);
                    break;
                case TableSourceType.OpenXml:
                    BindOpenXml(aNode.UnpivotClause);
                    break;
                case TableSourceType.DerivedTable:
                    BindDerivedTable(aNode.SampleClause);
                    break;
                case TableSourceType.JoinedTable:
                    BindJoin(aNode.JoinedTable);
                    break;
                case TableSourceType.Pivot:
                    BindPivot(aNode.HintClause);
                    break;
                case TableSourceType.Unpivot:
                    BindUnpivot(aNode.ForClause);
                    break;
                case TableSourceType.Variable:
                    BindVariableSource(aNode.WhereClause);
                    break;
                case TableSourceType.VariableFunctionCall:
                    BindVariableFunctionCall(aNode.WithClause);
                    break;
                case TableSourceType.ParenthesizedJoinedTable:
                    BindJoin(aNode.OperandTable);
                    break;
                case TableSourceType.GenerateSeries:
                    BindGenerateSeries(aNode.OrderClause);
                    break;
                case TableSourceType.Predict:
                    BindPredict(aNode.LockClause);
                    break;
                case TableSourceType.StringSplit:
                    BindStringSplit(aNode.AnnotationNode);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Binds both argument nodes before handling the alias. When the alias (Fourth) is present,
        /// it is declared as a table source holding one synthetic column named "value", so a
        /// reference such as s.value resolves to that column. Without an alias nothing is declared.
        /// </summary>
        private void BindStringSplit(AssignmentNode3 ts)
        {
            BindNode(ts.Second);
            BindNode(ts.Third);

            var alias = ts.Fourth;
            if (alias != null)
            {
                var declaredName = Scope.Declare(alias, ContextType.TableSource);
                var outputCol = new ContextInfo(new FullyQualifiedName("value", false), ResolvedKind.Column, ContextType.TableColumn, null);

                declaredName.AddItem(outputCol);
            }
        }

        /// <summary>
        /// The order is: the referenced name, the First node, then the WITH argument list. Only
        /// after that is the alias (Third) declared, and it is declared as a bare table source to
        /// which no columns are added.
        /// </summary>
        private void BindPredict(QuadPartNode ts)
        {
            BindNameReference(ts.Second);
            BindNode(ts.First);
            BindPredictArgs(ts.Fourth);

            var alias = ts.Third;
            if (alias != null)
                Scope.Declare(alias, ContextType.TableSource);
        }

        /// <summary>
        /// A missing WITH clause is allowed and binds nothing. Otherwise every column entry is
        /// passed to BindPredictArg.
        /// </summary>
        private void BindPredictArgs(ColumnListNode2 withClause)
        {
            if (withClause != null)
                Util.Extensions.IEnumerableExtensions.ForEach(withClause.Columns, BindPredictArg);
        }

        /// <summary>
        /// Each argument binds its two identifiers and the data type between them. No column
        /// context is declared for the argument.
        /// </summary>
        private void BindPredictArg(JoinNode column)
        {
            BindIdentifier(column.Left);
            BindDataType((DataTypeSpec)column.Alias);
            BindIdentifier(column.Right);
        }

        /// <summary>
        /// The three child nodes are bound in the order First, Third, Second.
        /// </summary>
        private void BindGenerateSeries(TripleChildNode ts)
        {
            BindNode(ts.First);
            BindNode(ts.Third);
            BindNode(ts.Second);
        }

        /// <summary>
        /// If the Primary variable is found in Scope, a new variable context is linked to that
        /// definition. If it is not found, the call is still bound. Argument items are then bound,
        /// the call gets a Function/Method context attached to this node, and an optional name is
        /// declared as a table variable.
        /// </summary>
        private void BindVariableFunctionCall(ColumnSetNode ts)
        {
            var variable = ts.Primary;
            if (variable != null)
            {
                var parentContext = Scope.Find(variable.FullName2);
                if (parentContext != null)
                {
                    var declaredContext = new ContextInfo(variable, ResolvedKind.Object, ContextType.Variable, null);
                    declaredContext.MakeReferenceTo(parentContext);
                }
            }

            foreach (var e in ts.ColumnItems)
                BindNode(e);

            var callContext = new ContextInfo(ts.Secondary, ResolvedKind.Function, ContextType.Method, null);
            callContext.AssignConstruct(ts);

            var name = ts.Tertiary;
            if (name != null)
            {
                // The declaration is tied to this node, and its columns come from ConstraintItems,
                // not from any function definition. Each of them becomes an OutputColumn, so two
                // constraint items give the name two columns.
                var existing = Scope.Declare(name, ContextType.TableVariable, ts);
                foreach (var column in ts.ConstraintItems)
                {
                    var outputCol = new ContextInfo(column, ResolvedKind.OutputColumn, ContextType.TableColumn, null);
                    existing.AddItem(outputCol);
                }
            }
        }

        /// <summary>
        /// Binds a table variable used as a source. If the variable has no definition in Scope, the
        /// method returns without declaring anything or logging an error.
        /// </summary>
        private void BindVariableSource(BinaryOperandNode ts)
        {
            var variable = ts.LeftOperand;
            var parentContext = Scope.Find(variable.FullName2);

            if (parentContext == null)
                return;

            var name = ts.RightOperand;
            // Aliased case, for example FROM @t x: x is declared, referenced to @t's definition
            // and given that definition's items, so a reference to x.col finds col directly on x.
            if (name != null)
            {
                /// aliased variable is like an object, so create a new context and link it to the definition context
                var declaredContext = new ContextInfo(variable, ResolvedKind.Object, ContextType.TableVariable, null);

                declaredContext.MakeReferenceTo(parentContext);
                var nameContext = Scope.Declare(name, ContextType.TableVariable);
                nameContext.MakeReferenceTo(parentContext);
                nameContext.AddItems(parentContext.Items);
                return;
            }

            /// if no name, we just declare it in the current parent context
            Scope.Declare(variable, ContextType.TableVariable);
            variable.Info.MakeReferenceTo(parentContext);
        }

        /// <summary>
        /// A null node is ignored. The three argument parts are bound first. The Options node, when
        /// present, becomes the container for the rowset's columns.
        /// </summary>
        private void BindOpenXml(MultiPartNode ts)
        {
            if (ts == null)
                return;

            BindNode(ts.FirstPart);
            BindNode(ts.SecondPart);
            BindNode(ts.ThirdPart);

            // When Options is absent, namecContext stays null. Columns from the clause definitions
            // are then declared straight into Scope, and the ?. on the columns of an object named
            // by Tail adds nothing.
            var namecContext = ts.Options != null ? Scope.Declare(ts.Options, ContextType.TableVariable, ts) : null;

            var name = ts.Tail;
            if (name != null)
            {
                // Tail is looked up as an object. Only when it is found is a reference defined and
                // its columns added to the container, so an unknown Tail leaves the container with
                // just the clause columns.
                var parentContext = FindObject(name.FullName2);
                if (parentContext != null)
                {
                    DefineReference(name, ContextType.TableVariable, ts, parentContext); // set relationship between variable and existing object
                    namecContext?.AddItems(parentContext.Items); // copy over all columns
                }
            }

            // Each clause's Trailer is bound before its column is declared. This keeps expressions
            // in the definition from seeing the column being declared.
            foreach (var rwDef in ts.Clauses)
            {
                BindNode(rwDef.Trailer);

                var column = new ContextInfo(rwDef.FirstOperand, ResolvedKind.Operator, ContextType.TableColumn, null);
                if (namecContext != null)
                    namecContext.AddItem(column);
                else
                    Scope.Declare(column);
            }
        }

        /// <summary>
        /// A null node is ignored. After the source expression and the identifier are bound, each
        /// option becomes a column declared directly in the current scope, not under an alias, so
        /// those columns resolve without a qualifier.
        /// </summary>
        private void BindOpenJson(TableOptionsNode5 ts)
        {
            if (ts == null)
                return;

            BindNode(ts.Name);
            BindIdentifier(ts.Owner);

            Util.Extensions.IEnumerableExtensions.ForEach(ts.Options, BindOpenJsonColumn);
        }

        /// <summary>
        /// The column is declared in Scope before its data type (Source) is bound.
        /// </summary>
        private void BindOpenJsonColumn(SelectClauseNode colDef)
        {
            var column = new ContextInfo(colDef.Target, ResolvedKind.Operator, ContextType.TableColumn, null);
            Scope.Declare(column);
            BindDataType((DataTypeSpec)colDef.Source);
        }

        /// <summary>
        /// Function arguments are always bound first, whatever the lookup finds. The name is then
        /// looked up with FindObject, and only a result whose Type is Function takes the first
        /// branch. Any other result, or none, falls through to TryBindDataSetColumn.
        /// </summary>
        private void BindFunctionSource(TripleOperandNode ts)
        {
            var fn = ts.Target;
            Util.Extensions.IEnumerableExtensions.ForEach(fn.Options, BindFunctionArgument);

            var parentContext = FindObject(fn.Name.FullName2);
            if (parentContext != null && parentContext.Type == ContextType.Function)
            {
                // With an alias, the alias is declared as a table variable, linked to the function
                // and given the function's columns. Without one, the function name itself is
                // declared as an Operator in this scope and linked.
                if (ts.First != null)
                {
                    var name = Scope.Declare(ts.First, ContextType.TableVariable);
                    name.MakeReferenceTo(parentContext);
                    name.AddItems(parentContext.Items);
                }
                else
                {
                    Scope.Declare(fn.Name, ContextType.Operator, fn);
                    fn.Name.Info.MakeReferenceTo(parentContext);
                }
            }
            else if (!TryBindDataSetColumn(this, ts))
            {
                var declaredContext = new ContextInfo(fn.Name, ResolvedKind.Udf, ContextType.Operator, null);

                // Unresolved function: an alias is still declared so that later references to it
                // bind. It holds no columns because the function's output is unknown.
                if (ts.First != null)
                    Scope.Declare(ts.First, ContextType.TableVariable);
            }
        }

        private void BindFunctionArgument(WrappedNode6 argument)
        {
            BindNode(argument.Operand);
        }

        private void BindRowset(CompoundNode ts)
        {
        }

        /// <summary>
        /// Binds the derived table's content first, then declares its alias. Subqueries bind
        /// through BindQueryBlock with false and VALUES rows through BindValuesRows. The four DML
        /// kinds bind nothing here, and any other kind throws. The default label's place among the
        /// cases has no effect on matching.
        /// </summary>
        void BindDerivedTable(DerivedTableNode ts)
        {
            switch (ts.GetDerivedTableType())
            {
                case DerivedTableType.Subquery:
                    BindQueryBlock(ts.Part1, false);
                    break;
                case DerivedTableType.Values:
                    BindValuesRows(ts.Part2);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
                case DerivedTableType.Delete:
                case DerivedTableType.Insert:
                case DerivedTableType.Merge:
                case DerivedTableType.Update:
                    break;
            }

            /// define the alias

            if (ts.Part7 != null)
            {
                // The alias (Part7) is declared as a table source for every kind. Only subqueries
                // and VALUES give it columns, so an aliased DML derived table has an alias with no
                // columns.
                var container = Scope.Declare(ts.Part7, ContextType.TableSource);
                switch (ts.GetDerivedTableType())
                {
                    case DerivedTableType.Subquery:
                        // The query contexts from BuildQueryContexts are attached to the alias's
                        // Info. CollectSourceColumns reads that Info when an UNPIVOT sits over
                        // this derived table.
                        var containees = BuildQueryContexts(ts.Part1);
                        ts.Part7.Info.AddItems(containees);

                        // Each entry of the explicit column list becomes a derived column of the alias.
                        Util.Extensions.IEnumerableExtensions.ForEach(ts.Items, item =>
                            container.AddItem(new ContextInfo(item, ResolvedKind.Name, ContextType.DerivedColumn)));
                        break;

                    case DerivedTableType.Values:
                        // For VALUES, each item in ts.Items becomes a DerivedColumn on the
                        // container. For example, AS v(a, b) gives v the two columns a and b.
                        Util.Extensions.IEnumerableExtensions.ForEach(ts.Items, s =>
                        {
                            var se = new ContextInfo(s, ResolvedKind.Operator, ContextType.DerivedColumn, null);
                            container.AddItem(se);
                        });
                        break;
                }
            }
        }

        /// <summary>
        /// Only binds the expressions in each row. The column names come from the alias list in
        /// BindDerivedTable.
        /// </summary>
        void BindValuesRows(EntryListNode3 tv)
        {
            Util.Extensions.IEnumerableExtensions.ForEach(tv.Entries, r =>
            {
                BindNodes(r.Entries);
            });
        }

        /// <summary>
        /// Language is bound as a name reference first. The optional Query node becomes a table
        /// source with two fixed columns, key and rank, before the search key, value, options and
        /// column list are bound.
        /// </summary>
        private void BindFullTextSearch(FullTextSearchNode ts)
        {
            BindNameReference(ts.Language);

            if (ts.Query != null)
            {
                var container = Scope.Declare(ts.Query, ContextType.TableSource);
                container.AddItem(new ContextInfo(new FullyQualifiedName("key", false), ResolvedKind.Column, ContextType.TableColumn, null));
                container.AddItem(new ContextInfo(new FullyQualifiedName("rank", false), ResolvedKind.Column, ContextType.TableColumn, null));
            }

            BindNode(ts.SearchKey);
            BindNode(ts.SearchValue);
            BindNode(ts.Options);
            Util.Extensions.IEnumerableExtensions.ForEach(ts.Columns, BindNameReference);
        }

        /// <summary>
        /// The name is looked up in Scope first and only then as a database object through
        /// FindObjectByName. A scope lookup covers names declared earlier in the script.
        /// </summary>
        private void BindTableAlias(NamedObjectReference ts)
        {
            var objName = ts.Name;
            var withName = ts.Alias;
            var parentContext = Scope.Find(objName);
            if (parentContext == null)
                parentContext = FindObjectByName(objName);

            ContextInfo namecContext = null;
            // A name context is needed when the object is found or an alias exists. An existing
            // Info on the name node is reused, which avoids declaring the same node twice.
            // Otherwise the name is declared here and linked to the object it refers to.
            if (parentContext != null || withName != null)
            {
                var declaredContext = objName.Info;
                if (declaredContext != null)
                {
                    namecContext = declaredContext;
                }
                else
                {
                    namecContext = Scope.Declare(objName, ContextType.Alias, ts);
                    namecContext.MakeReferenceTo(parentContext);
                }
            }
            // An unknown object is logged only when there is also no alias. An aliased unknown
            // table therefore produces no error here.
            if (parentContext == null && withName == null)
                LogUnknown(objName.FullName2, objName, InvalidReferenceType.Object);

            // Any system-time clause on the reference is bound after the name and before the alias
            // is declared.
            BindSystemTime(ts.Schema);

            // The alias, if any, is declared as a table source pointing at the name context.
            // Otherwise a schema-qualified name also declares the part returned by GetObjectName4,
            // so the table can be qualified by that shorter name.
            if (withName != null)
                Scope.Declare(withName, ContextType.TableAlias).MakeReferenceTo(namecContext);
            else if (objName.HasSchema())
                Scope.Declare(objName.GetObjectName4(), ContextType.TableAlias).MakeReferenceTo(namecContext);
        }

        /// <summary>
        /// A null period is ignored. Each period type binds only the nodes it owns, All binds
        /// nothing, and any unknown type throws ArgumentOutOfRangeException.
        /// </summary>
        private void BindSystemTime(SystemTimePeriod ts)
        {
            if (ts == null)
                return;

            switch (ts.GetPeriodType())
            {
                case SystemTimeType.AsOf:
                    BindNode(ts.StartColumn);
                    break;
                case SystemTimeType.Between:
                    BindNode(ts.EndColumn);
                    BindNode(ts.RetentionPeriod);
                    break;
                case SystemTimeType.ContainedIn:
                    BindNode(ts.HistoryTable);
                    BindNode(ts.PeriodName);
                    break;
                case SystemTimeType.FromTo:
                    BindNode(ts.PeriodStart);
                    BindNode(ts.PeriodEnd);
                    break;
                case SystemTimeType.All:
                    // nothing to do here
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// The inner source is bound first so that its alias and columns exist. Then come the
        /// aggregate expression and the pivot column name.
        /// </summary>
        private void BindPivot(ThreePartNode2 pv)
        {
            BindTableSource(pv.Source);
            var piv = pv.Target;
            BindNode(piv.Primary);
            BindNameReference(piv.Name);

            // The pivot alias is declared in the scope of the nearest enclosing SelectStatement,
            // falling back to CreateViewStatement3, not in the current Scope. If neither exists,
            // or Declare returns null, no columns are added.
            Scope scope = pv.FindParentOfType<SelectStatement>()?.Scope ?? pv.FindParentOfType<CreateViewStatement3>()?.Scope;

            if (scope == null)
                return;

            var declaredName = scope.Declare(pv.Condition, ContextType.PivotTable, pv);
            if (declaredName == null)
                return;

            // The array starts empty, so a source that is not a derived-table subquery adds no
            // source columns. Only the IN-list items are added.
            var contexts = Array.Empty<ContextInfo>();
            var subquery = pv.Source.SampleClause?.Part1;
            if (subquery != null)
                contexts = BuildQueryContexts(subquery);

            foreach (var context in contexts)
            {
                // Contexts without a Parent are added directly. A context that already has a
                // parent is not added as is: a new TableColumn with the same name is created and
                // references it instead.
                if (context.Parent == null)
                {
                    declaredName.AddItem(context);
                }
                else
                {
                    var column = new ContextInfo(context.Name, ResolvedKind.Udf, ContextType.TableColumn, null);
                    column.MakeReferenceTo(context);
                    declaredName.AddItem(column);
                }
            }

            // Each item of the IN list becomes a column of the pivot. For example, IN ([1], [2])
            // adds two columns.
            foreach (var item in pv.Target.Items)
            {
                var column = new ContextInfo(item, ResolvedKind.Column, ContextType.TableColumn, null);
                declaredName.AddItem(column);
            }
        }

        /// <summary>
        /// The source is bound first and its columns collected, so UNPIVOT entries can be matched
        /// to real columns.
        /// </summary>
        private void BindUnpivot(UnpivotClause2 pv)
        {
            BindTableSource(pv.First);
            var unpiv = pv.Second;

            var sourceColumns = CollectSourceColumns(pv.First);

            // Each entry is matched case-insensitively against the source columns. A match defines
            // the entry's identifier as a reference to that column, and an entry with no match is
            // left unbound.
            foreach (var entry in unpiv.Entries)
            {
                var column = sourceColumns.FirstOrDefault(x => MatchesNameIgnoreCase(entry, x));
                if (column != null)
                    DefineReference(entry.ObjectIdentifier, ContextType.TableColumn, pv, column);
            }

            var declaredName = pv.Third != null ? Scope.Declare(pv.Third, ContextType.PivotTable, pv) : null;

            // This is the same case-insensitive comparison as the match above. For source columns
            // Id, Q1 and Q2 with entries q1 and q2, only Id passes on to the alias.
            var unpivotedNames = new HashSet<string>(unpiv.Entries.Select(p => p.GetObjectName4()), StringComparer.OrdinalIgnoreCase);
            foreach (var column in sourceColumns)
            {
                if (!unpivotedNames.Contains(column.Name.Name))
                    declaredName?.AddItem(new ContextInfo(column.Name, ResolvedKind.Column, ContextType.TableColumn, null));
            }

            // The Header and Footer nodes, when present, each add one more column to the alias.
            // Each AddItem uses ?., so every column is skipped when there is no alias.
            var valueColumn = unpiv.Header;
            if (valueColumn != null)
            {
                var valCol = new ContextInfo(valueColumn, ResolvedKind.Column, ContextType.TableColumn, null);
                declaredName?.AddItem(valCol);
            }

            var forColumnName = unpiv.Footer;
            if (forColumnName != null)
            {
                var forColumn = new ContextInfo(forColumnName.ObjectIdentifier, ResolvedKind.Column, ContextType.TableColumn, null);
                declaredName?.AddItem(forColumn);
            }
        }

        #region Helpers

        /// <summary>
        /// Collects a table source's columns in fixed precedence: first the derived-table alias,
        /// then the table alias, then the object the table name references. The first non-null
        /// context wins, and the result is an empty list, never null, when none is found.
        /// </summary>
        static List<ContextInfo> CollectSourceColumns(TableSourceNode ts)
        {
            var h = new List<ContextInfo>();
            var context = ts.SampleClause?.Part7?.Info;
            if (context != null)
            {
                h.AddRange(context.Items);
            }
            else
            {
                context = ts.TableReference?.Alias?.Info;
                if (context != null)
                {
                    h.AddRange(context.Items);
                }
                else
                {
                    context = ts.TableReference?.Name?.Info?.ReferenceTo;
                    if (context != null)
                        h.AddRange(context.Items);
                }
            }
            return h;
        }

        #endregion

        /// <summary>
        /// A null block binds nothing.
        /// </summary>
        void BindRoutineBody(StatementBlock3 ts)
        {
            if (ts == null)
                return;
            BindStatementBodies(ts.Statements);
        }

        /// <summary>
        /// These body binders set Scope to the statement's own scope and do not restore it. Callers
        /// that need the previous scope must save it themselves.
        /// </summary>
        void BindProcedureBody(CreateProcedureStatement ts)
        {
            Scope = ts.Scope;
            BindStatementBodies(ts.Statements);
        }

        void BindModuleBody(CompoundStatement8 ctx)
        {
            Scope = ctx.Scope;
            BindStatementBodies(ctx.Statements);
        }

        void BindCheckBody(TriggerStatement2 ts)
        {
            Scope = ts.Scope;
            BindStatementBodies(ts.Statements);
        }

        /// <summary>
        /// DeclareObjectAndEnterScope enters the procedure's scope, so parameters are bound and
        /// attached there. The finally block pops that scope even when binding a parameter throws.
        /// </summary>
        void DeclareParameterizedObject(CreateProcedureStatement ts)
        {
            var declared = DeclareObjectAndEnterScope(ts.ProcedureName, ts, ContextType.Procedure);
            try
            {
                foreach (var def in ts.ProcedureParameters)
                {
                    var declaredVariable = BindParameter(def);
                    declared.AddParameter(declaredVariable);
                }
            }
            finally { PopScope(); }
        }

        /// <summary>
        /// CurrentSchema is saved and restored in finally, so a schema set while declaring one
        /// object does not leak into the next. Statement types without a case return unchanged,
        /// though finally still runs.
        /// </summary>
        public override void BindObjectDeclarationHeader(IObjectDeclaration statement)
        {
            var currentSchema = CurrentSchema;
            try
            {
                switch (statement)
                {
                    case AlterColumnStatement ac:
                        BindTypeDeclaration(ac);
                        break;
                    case CreateSequenceStatement2 cs:
                        DeclareTableObject(cs);
                        break;
                    case CreateTableStatement4 ct:
                        DeclareTableColumns(ct);
                        break;
                    case CreateExternalTableStatement et:
                        BindExternalTable(et);
                        break;
                    case CreateViewStatement3 cv:
                        BindViewDeclaration(cv);
                        break;
                    case CreateProcedureStatement cp:
                        DeclareParameterizedObject(cp);
                        break;
                    case CreateFunctionStatement cf:
                        BindFunctionDeclaration(cf);
                        break;
                    case CreateTriggerStatement tr:
                        BindProcedureDeclaration(tr);
                        break;
                    case CreateSynonymStatement sy:
                        BindViewDeclaration(sy);
                        break;
                    default:
                        return;
                }
            }
            finally
            {
                CurrentSchema = currentSchema;
            }
        }

        /// <summary>
        /// The sequence name is declared with ContextType.Table through DeclareObjectAndEnterScope.
        /// </summary>
        private void DeclareTableObject(CreateSequenceStatement2 ctx)
        {
            DeclareObjectAndEnterScope(ctx.SequenceName, ctx, ContextType.Table);
        }

        /// <summary>
        /// Declares every SingleChildStatement4 among the given nodes, and every nested one beneath
        /// them, as a label in the declaration scope.
        /// </summary>
        private void DeclareNestedNodes(AstNode[] nodes)
        {
            foreach (var node in nodes.OfType<SingleChildStatement4>())
            {
                DeclareNode(node);
                foreach (var child in node.GetAllChildrenRecursivelyOfType<SingleChildStatement4>())
                    DeclareNode(child);
            }
        }

        /// <summary>
        /// The label is declared in GetDeclarationScope() rather than the current Scope, and its
        /// name comes from Body.
        /// </summary>
        internal void DeclareNode(SingleChildStatement4 node)
        {
            GetDeclarationScope().Declare(node.Body, ContextType.Label);
        }

        protected override void BindStatementHeaders(IEnumerable<AstNode> statementNodes)
        {
            // An input that is already a Statement array is used as is. Anything else is
            // materialized once, so the sequence is not enumerated again by the loop and the base
            // call.
            AstNode[] statements = statementNodes as Statement[] ?? statementNodes.ToArray();

            // Labels at any depth are declared before base.BindStatementHeaders runs, so they
            // already exist when statement headers are bound.
            foreach (var statement in statements)
            {
                if (statement is SingleChildStatement4 node)
                    DeclareNode(node);

                foreach (var child in statement.GetAllChildrenRecursivelyOfType<SingleChildStatement4>())
                    DeclareNode(child);
            }

            base.BindStatementHeaders(statements);
        }

        internal bool IsSameName(string a, SimpleName b)
        {
            // Delegates to the context manager, so the comparison follows the same identifier
            // rules as name lookup.
            return Context.IsSameIdentifier(a, b);
        }

        internal SemanticError[] GetErrors()
        {
            // Returns the errors collected through AddError. ClearErrors does not clear this
            // collection.
            return _errors.ToArray();
        }

        void AddError(SemanticError error)
        {
            _errors.Add(error);
        }

        /// <summary>
        /// Creates an enclosed context manager
        /// </summary>
        public override void EnterChildContext()
        {
            // The new manager is built around the current one. The cast throws
            // InvalidCastException if Context is not a SybaseContextManager.
            Context = new SybaseContextManager((SybaseContextManager)Context);
        }

        #region Public API

        /// <summary>
        /// Clears all errors that are currently cached
        /// </summary>
        public void ClearErrors()
        {
            // Clears only _unknowns and _ambiguities, and the null-conditional calls allow either
            // list to be absent.
            _unknowns?.Clear();
            _ambiguities?.Clear();
        }

        /// <summary>
        /// Gets the binding information of the name at a given offset
        /// </summary>
        public static ContextInfo GetInfoAtOffset(CompilationUnit compilationUnit, int offset)
        {
            // A null compilation unit or statement list yields an empty sequence, so the method
            // returns null. Cast<Statement> throws if an element is not a Statement.
            var statements = compilationUnit?.Statements?.Cast<Statement>() ?? Array.Empty<Statement>();

            foreach (var stmt in statements)
            {
                // A new visitor is made per statement. A capacity of 2 is enough to tell one hit
                // from several.
                var refs = new NamesAtOffsetVisitor()
                    {Offset = offset, Results = new List<AstNode>(2)};
                stmt.AcceptChildren(ref refs);
                // The first statement with any hit decides the result. More than one name at the
                // offset returns null, and so does a single hit that is not a resolved INameNode.
                if (refs.Results.Count > 0)
                {
                    if (refs.Results.Count > 1)
                        return null;

                    if (refs.Results[0] is INameNode name
                        && name.IsResolved)
                        return name.Info;

                    return null;
                }
            }

            return null;
        }

        /// <summary>
        /// The statement must implement IObjectDeclaration, otherwise the cast throws. The query is
        /// lazy, so it runs each time the result is enumerated.
        /// </summary>
        public static IEnumerable<TypedQualifiedName> GetExternalReferences(Statement stmt)
        {
            var stmtName = ((IObjectDeclaration)stmt).DeclaredName.FullName2;

            // Each resolved name is followed to its end reference. Only object, function,
            // procedure and operator contexts are kept, built-ins are dropped, and duplicates are
            // removed before the statement's own name is excluded. For example, procedure P that
            // reads T twice and calls F yields T and F once each, without P.
            var references =
                stmt
                    .GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>()
                    .Where(x => x.IsResolved)
                    .Select(x => x.Info)
                    .Where(p => p.Type == ContextType.Object
                                || p.Type == ContextType.Function
                                || p.Type == ContextType.Procedure
                                || p.Type == ContextType.Operator)
                    .Where(x => x.ResolvedAs != ResolvedKind.Unresolved)
                    .Distinct()
                    .Where(p => p.Name != stmtName)
                    .Select(info => new TypedQualifiedName { Name = info.ReferenceTo!.Name, Type = info.Type });

            return references;
        }
        #endregion

        #endregion

        private void BindSourceExpression(ChildStatement2 ctx)
        {
            BindNameReference(ctx.Child);
        }

        private void BindTypeReference(WrappedStatement7 ctx)
        {
            BindIdentifier(ctx.Expression);
        }

        private void BindAssignmentTarget(ConditionalBlockStatement2 ctx)
        {
            BindIdentifiers(ctx.Blocks);
        }

        private void BindColumnReference(OptionalStatement ctx)
        {
            BindIdentifier(ctx.Body);
        }

        private void BindDefaultValue(NamedFlagStatement ctx)
        {
            BindIdentifier(ctx.NameNode);
        }

        private static void SkipAuditStatement(WrappedStatement3 ast) { }
        private static void SkipLoginStatement(WrappedValueStatement ast) { }
        private static void SkipUserStatement(ClauseStatement ast) { }
        private static void SkipCredentialStatement(ContentStatement ast) { }
        private static void SkipResourcePoolStatement(WrappedStatement6 ast) { }
        private static void SkipExtensionStatement(WrapperStatement2 ast) { }
        private static void SkipEventStatement(WrapperStatement6 ast) { }
        private static void SkipDatabaseStatement(WrappedStatement4 ast) { }
        private static void SkipIndexStatement(ChildStatement ast) { }
        private static void SkipViewStatement(OptionStatement3 ast) { }

        /// <summary>
        /// Each option is resolved as a database name by the shared BuiltinBinder instance.
        /// </summary>
        private void BindDependencyList(OptionStatement2 ctx)
        {
            Util.Extensions.IEnumerableExtensions.ForEach(ctx.Options, BindNode);
        }

        private static void SkipConstraintStatement(ItemListStatement2 ast) { }
        private static void SkipTypeStatement(StatementHolderNode ast) { }
        private static void SkipSynonymStatement(ReturnStatementNode ast) { }
        private static void SkipAssemblyStatement(SingleChildStatement3 ast) { }
        private static void SkipColumnStatement(ExpressionStatement ast) { }
        private static void SkipFunctionStatement(CompoundStatement7 ast) { }
        private static void SkipSecurityPolicyStatement(WrapperStatement4 ast) { }
        private static void SkipExternalTableStatement(SingleChildStatement ast) { }
        private static void SkipServerStatement(DropEventNotificationStatement ast) { }
        private static void SkipEndpointStatement(WrappedStatement10 ast) { }
        private static void SkipContractStatement(ContractStatement ast) { }
        private static void SkipQueueStatement(TsqlWrapperStatement ast) { }
        private static void SkipMessageTypeStatement(WrapperStatement9 ast) { }

        private void BindVariableList(BlockStatement4 ctx)
        {
            // The resolver needs Binder and Statement set before ResolveItem runs over each nested
            // statement.
            Util.Extensions.IEnumerableExtensions.ForEach(ctx.Statements, BindNode);
        }

        private static void SkipRouteStatement(SingleNameStatement ast) { }
        private static void SkipSchemaStatement(EmptyStatement3 ast) { }
        private static void SkipBrokerStatement(WrappedStatement2 ast) { }

        private void BindPartitionFunction(OtherSingleChildStatement ctx)
        {
            // The child is resolved directly as a partition function of type Function through the
            // static ResolveAs, without a scope lookup.
            BaseContextManager.ResolveAs(ctx.Child, ResolvedKind.PartitionFunction, ContextType.Function);
        }

        private static void SkipPartitionStatement(SingleOperandStatement2 ast) { }
    }
}
