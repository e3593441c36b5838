/*
 * Converts dialect-neutral (Omni) syntax nodes into SQL Server (Tsql) nodes, and converts several
 * clause-level nodes back the other way. ConvertStatement is the entry point for whole statements:
 * it picks a per-kind converter by pattern match, and each converter returns an array, so one
 * source statement can yield zero, one or several target statements. Clause helpers for table
 * hints, indexes, aliases, temporal periods, sampling, subqueries and string literals come in
 * matched pairs (ToBase…/ToOmni…) that copy fields across between the two trees. Null inputs are
 * passed through as null wherever a helper checks for them.
 */
using System;
using System.Linq;
using Parser.Base;
using Omni = Parser.Omni.Ast;
using Tsql = Parser.TSQL.Base.Ast;

internal partial class AstConverter
{
    /// <summary>
    /// Returns an array because some kinds expand or vanish, e.g. SqlPlus yields an empty array.
    /// Kinds with no SQL Server counterpart throw TranspilationNotImplementedException, which
    /// callers can tell apart from crashes.
    /// </summary>
    internal virtual Tsql.Statement[] ConvertStatement(Omni.Statement statement)
    {
        Tsql.Statement[] result;
        try
        {
            // Case order only matters where one Omni type derives from another; the first matching
            // case wins.
            switch (statement)
            {
                case Omni.AlterTable alterTable:
                    result = ConvertAlterTable(alterTable);
                    break;
                case Omni.AssignmentStatement assignment:
                    // Assignment statements are accepted only when AllowBareIdentifiers() returns
                    // true; otherwise they are rejected like any unsupported statement.
                    if (!AllowBareIdentifiers())
                        throw new TranspilationNotImplementedException("Statement of type " + statement.NodeName + " does not exist in TSQL context", (string)null);
                    result = ConvertAssignmentStatement(assignment);
                    break;
                case Omni.BatchTerminator batchTerminator:
                    result = ToBaseBatchTerminator(batchTerminator);
                    break;
                case Omni.BeginTran beginTran:
                    result = ToBaseBeginTran(beginTran);
                    break;
                case Omni.BeginTryCatch beginTryCatch:
                    result = ToBaseBeginTryCatch(beginTryCatch);
                    break;
                case Omni.Block block:
                    result = ToBaseBlock(block);
                    break;
                case Omni.Break breakStatement:
                    result = ToBaseBreak(breakStatement);
                    break;
                case Omni.Checkpoint checkpoint:
                    result = ToBaseCheckpoint(checkpoint);
                    break;
                case Omni.CloseCursor closeCursor:
                    result = ToBaseCloseCursor(closeCursor);
                    break;
                case Omni.Comment comment:
                    result = ToTsqlComment(comment);
                    break;
                case Omni.CommitTran commitTran:
                    result = ToTsqlCommitTran(commitTran);
                    break;
                case Omni.Continue continueStatement:
                    result = ToTsqlContinue(continueStatement);
                    break;
                case Omni.CreateLogin createLogin:
                    result = ToTsqlCreateLogin(createLogin);
                    break;
                case Omni.CreateRole createRole:
                    result = ToTsqlCreateRole(createRole);
                    break;
                case Omni.CreateSynonym createSynonym:
                    result = ToTsqlCreateSynonym(createSynonym);
                    break;
                case Omni.CreateUser createUser:
                    result = ToInternalCreateUser(createUser);
                    break;
                case Omni.DbccStatement dbcc:
                    result = ToInternalDbcc(dbcc);
                    break;
                case Omni.DeallocateCursor deallocateCursor:
                    result = ToInternalDeallocateCursor(deallocateCursor);
                    break;
                case Omni.DeclareCursor declareCursor:
                    result = ToInternalDeclareCursor(declareCursor);
                    break;
                case Omni.Delete delete:
                    result = ToInternalDelete(delete);
                    break;
                case Omni.DisableTrigger disableTrigger:
                    result = ToInternalDisableTrigger(disableTrigger);
                    break;
                case Omni.DropIndex dropIndex:
                    result = ToInternalDropIndex(dropIndex);
                    break;
                case Omni.DropTable dropTable:
                    result = ToInternalDropTable(dropTable);
                    break;
                case Omni.DropView dropView:
                    result = ToInternalDropView(dropView);
                    break;
                case Omni.DropUser dropUser:
                    result = ToInternalDropUser(dropUser);
                    break;
                case Omni.DropDatabase dropDatabase:
                    result = ToInternalDropDatabase(dropDatabase);
                    break;
                case Omni.EnableTrigger enableTrigger:
                    result = ToInternalEnableTrigger(enableTrigger);
                    break;
                case Omni.ProcedureCall procedureCall:
                    result = ToStatements(procedureCall);
                    break;
                case Omni.FetchCursor fetchCursor:
                    result = TranslateFetchCursor(fetchCursor);
                    break;
                case Omni.Goto gotoStatement:
                    result = ConvertGoto(gotoStatement);
                    break;
                case Omni.Grant grant:
                    result = ConvertGrant(grant);
                    break;
                case Omni.IfStatement ifStatement:
                    result = ToTsqlIfStatements(ifStatement);
                    break;
                case Omni.Insert insert:
                    result = ToTsqlInserts(insert);
                    break;
                case Omni.Label label:
                    result = ToInternalLabel(label);
                    break;
                case Omni.Merge merge:
                    result = ToInternalMerge(merge);
                    break;
                case Omni.NullStatement nullStatement:
                    result = ToInternalNullStatement(nullStatement);
                    break;
                case Omni.OpenCursor openCursor:
                    result = ToInternalOpenCursor(openCursor);
                    break;
                case Omni.Print print:
                    result = ToTsqlPrint(print);
                    break;
                case Omni.RaisError raisError:
                    result = ConvertRaisErrorToBase(raisError);
                    break;
                case Omni.Reconfigure reconfigure:
                    result = ConvertReconfigureToBase(reconfigure);
                    break;
                case Omni.Return returnStatement:
                    result = ConvertReturnToBase(returnStatement);
                    break;
                case Omni.Revert revert:
                    result = ConvertRevertToBase(revert);
                    break;
                case Omni.Revoke revoke:
                    result = ConvertRevokeToBase(revoke);
                    break;
                case Omni.RollbackTran rollbackTran:
                    result = ConvertRollbackTranToBase(rollbackTran);
                    break;
                case Omni.Savepoint savepoint:
                    result = ConvertSavepointToBase(savepoint);
                    break;
                case Omni.Select select:
                    result = ToInternalSelect(select);
                    break;
                case Omni.Set set:
                    result = ToInternalSetOption(set);
                    break;
                case Omni.TruncateStatement truncate:
                    result = ConvertTruncateStatement(truncate);
                    break;
                case Omni.Update update:
                    result = ToUpdateNodes(update);
                    break;
                case Omni.UpdateStatisticsStatement updateStatistics:
                    result = ToUpdateStatisticsNode(updateStatistics);
                    break;
                case Omni.UseDatabase useDatabase:
                    result = ToUseDatabaseNodes(useDatabase);
                    break;
                case Omni.WaitFor waitFor:
                    result = ToWaitForNodes(waitFor);
                    break;
                case Omni.While whileStatement:
                    result = ToWhileNodes(whileStatement);
                    break;
                case Omni.AlterProcedure alterProcedure:
                    result = ConvertAlterProcedure(alterProcedure);
                    break;
                case Omni.CreateProcedure createProcedure:
                    result = ToTsqlCreateProcedure(createProcedure);
                    break;
                case Omni.AlterFunction alterFunction:
                    result = ConvertAlterFunction(alterFunction);
                    break;
                case Omni.CreateFunction createFunction:
                    result = ToTsqlCreateFunction(createFunction);
                    break;
                case Omni.AlterTrigger alterTrigger:
                    result = ConvertAlterTrigger(alterTrigger);
                    break;
                case Omni.CreateTrigger createTrigger:
                    result = ToTsqlCreateTrigger(createTrigger);
                    break;
                case Omni.AlterView alterView:
                    result = ConvertAlterView(alterView);
                    break;
                case Omni.CreateView createView:
                    result = ToInternalCreateView(createView);
                    break;
                case Omni.VariableDeclaration variableDeclaration:
                    result = ToInternalDeclare(variableDeclaration);
                    break;
                case Omni.CreateSequence _:
                    throw new TranspilationNotImplementedException("CreateSequence does not exist in TSQL context", (string)null);
                case Omni.CreateType _:
                    throw new TranspilationNotImplementedException("CreateType does not exist in TSQL context", (string)null);
                case Omni.CreateIndex _:
                    throw new TranspilationNotImplementedException("CreateIndex does not exist in TSQL context", (string)null);
                case Omni.CreateMaterializedViewLog _:
                    throw new TranspilationNotImplementedException("CreateMaterializedViewLog does not exist in TSQL context", (string)null);
                case Omni.CreateMaterializedZonemap _:
                    throw new TranspilationNotImplementedException("CreateMaterializedZonemap does not exist in TSQL context", (string)null);
                case Omni.ExecuteDynamicSql _:
                    throw new TranspilationNotImplementedException("ExecuteDynamicSql does not exist in TSQL context", (string)null);
                case Omni.SqlPlus _:
                    // SqlPlus statements produce no output statement at all, so they are dropped
                    // from the converted script rather than raising an error.
                    result = Array.Empty<Tsql.Statement>();
                    break;
                case Omni.NativeStatement native:
                    // Native statements are passed through as their raw source text inside a
                    // NamePairNode, with a label naming where the text came from. For example,
                    // SourceDialect null and SourceNode "X" give the label "ANSI SQL converted
                    // node 'X'"; a null SourceText becomes an empty string.
                    result = new Tsql.Statement[]
                    {
                        new NamePairNode(native.TextRange, native.SourceText ?? string.Empty, (native.SourceDialect ?? "ANSI SQL") + " converted node '" + (native.SourceNode ?? statement.NodeName) + "'")
                    };
                    break;
                default:
                    // Any Omni statement kind not listed above ends here, reported by its
                    // NodeName.
                    throw new TranspilationNotImplementedException("Statement of type " + statement.NodeName + " does not exist in TSQL context", (string)null);
            }
        }
        catch (Exception s) when (!(s is NotImplementedException) && !(s is TranspilationException))
        {
            // Unexpected failures are rewrapped with the offending node's name, the message and
            // the stack trace in the text, keeping the original as the inner exception.
            // NotImplementedException and TranspilationException are excluded by the filter and
            // propagate unchanged.
            throw new Exception($"\n\n[{statement.NodeName}]\n\n{s.Message}\n\n{s.StackTrace}", s);
        }
        return result;
    }

    /// <summary>
    /// Reinterprets a generic binary node as a STRING_AGG call: Left becomes the aggregated
    /// expression, Right the separator, and the node's Operator slot is read as the ORDER BY
    /// clause.
    /// </summary>
    private Omni.StringAggFunction CreateStringAggFunction(BinaryConditionNode a)
    {
        var c = new Omni.StringAggFunction(a.TextRange)
        {
            Expression = ToOmniExpression(a.Left),
            Separator = ToOmniExpression(a.Right),
            OrderByClause = ToOmniOrderByClause(a.Operator)
        };
        return c;
    }

    /// <summary>
    /// Wraps the literal's ValueText in a SQL Server quoted literal; a null literal maps to null so
    /// optional fields can be converted without checks.
    /// </summary>
    internal QuotedStringLiteral ToBaseStringLiteral(Omni.StringLiteral a)
    {
        if (a == null)
            return null;
        var c = new QuotedStringLiteral(a.ValueText, a.TextRange);
        return c;
    }

    /// <summary>
    /// Inverse of ToBaseStringLiteral, taking the text from GetName(); null stays null.
    /// </summary>
    internal Omni.StringLiteral ToOmniStringLiteral(QuotedStringLiteral a)
    {
        if (a == null)
            return null;
        var c = new Omni.StringLiteral(a.GetName(), a.TextRange);
        return c;
    }

    /// <summary>
    /// Builds a standard function call named string_agg from the node's First and Second operands.
    /// OfType&lt;Omni.Expression&gt; drops operands that convert to null, so a missing separator
    /// yields a one-parameter call instead of a null parameter.
    /// </summary>
    internal Omni.StandardFunctionExpression CreateStandardFunction(AssignmentNode3 a)
    {
        var c = new Omni.StandardFunctionExpression(a.TextRange)
        {
            Name = Omni.FullName.Build("string_agg"),
            Type = Parser.Omni.FunctionType.Standard,
            Parameters = new Omni.Expression[]
            {
                ToOmniExpression(a.First),
                ToOmniExpression(a.Second)
            }.OfType<Omni.Expression>().Select<Omni.Expression, Omni.FunctionCallParameter>(Omni.FunctionCallParameter.Build).ToArray()
        };
        return c;
    }

    /// <summary>
    /// Builds an Omni subquery from a query expression, carrying joined query blocks, ORDER BY and
    /// the SQL Server FOR clause. A null input returns null.
    /// </summary>
    internal Omni.Subquery ToOmniSubquery(QueryExpressionNode a)
    {
        if (a == null)
            return null;

        // QueryBlock prefers Body.Query and falls back to the block inside Body.Inner4 when the
        // first conversion returns null.
        var c = new Omni.Subquery(a.TextRange)
        {
            QueryBlock = ToOmniQueryBlock(a.Body?.Query) ?? ToOmniQueryBlock(a.Body?.Inner4?.Query),
            JoinedQueries = a.Body?.Clauses.Select(ToJoinedQueryBlock).ToArray(),
            OrderBy = ToOmniOrderByClause(a.Clause),
            For = ToOmniSqlServerForClause(a.Modifier)
        };
        // Type records which shape was found: QueryBlock when Body.Query is present,
        // ParenthesizedSubquery when only Inner4 is present, and Invalid when Body is missing or
        // has neither.
        c.Type = a.Body != null && a.Body.Query != null ? Parser.Omni.SubqueryType.QueryBlock
            : a.Body != null && a.Body.Inner4 != null ? Parser.Omni.SubqueryType.ParenthesizedSubquery
            : Parser.Omni.SubqueryType.Invalid;
        return c;
    }

    /// <summary>
    /// Requires a non-null hint. The force-seek index name goes to Source, index values to
    /// FirstItems, and force-seek columns to HintList; ToOmniTableHint reads the same slots back,
    /// so the two must stay in step.
    /// </summary>
    internal TableHintClause ToBaseTableHint(Omni.TableHint a)
    {
        var c = new TableHintClause(a.TextRange);
        c.SetTableHintType(ToBaseTableHintType(a.Type));
        c.Source = ToTsqlIdentifier(a.ForceSeekIndex);

        // AddRange appends to collections the new clause already owns, so the order of index
        // values and columns is preserved.
        c.FirstItems.AddRange(a.IndexValues.Select(TranslateExpression));
        c.HintList.AddRange(a.ForceSeekIndexColumns.Select(ToTsqlIdentifier));

        return c;
    }

    /// <summary>
    /// Mirror of ToBaseTableHint. Any change to which slot holds which field must be made in both
    /// methods, or round trips will swap data.
    /// </summary>
    internal Omni.TableHint ToOmniTableHint(TableHintClause a)
    {
        var c = new Omni.TableHint(a.TextRange)
        {
            ForceSeekIndex = ToOmniIdentifier(a.Source),
            Type = ToOmniTableHintType(a.GetTableHintType()),
            IndexValues = a.FirstItems.Select(ToOmniExpression).ToArray(),
            ForceSeekIndexColumns = a.HintList.Select(ToOmniIdentifier).ToArray()
        };
        return c;
    }

    /// <summary>
    /// Limited hints carry only a type, so only the type enum is mapped.
    /// </summary>
    internal TableHintNode ToBaseTableHintLimited(Omni.TableHintLimited a)
    {
        var c = new TableHintNode(a.TextRange);
        c.SetHintType(ToBaseTableHintLimitedType(a.Type));
        return c;
    }

    internal Omni.TableHintLimited ToOmniTableHintLimited(TableHintNode a)
    {
        var c = new Omni.TableHintLimited(a.TextRange)
        {
            Type = ToOmniTableHintLimitedType(a.GetHintType())
        };
        return c;
    }

    /// <summary>
    /// Maps an Omni index definition to SQL Server, copying the name and converting each column to
    /// a sort item. The index type is not set on this path.
    /// </summary>
    internal TableIndexDefinition ToBaseTableIndex(Omni.TableIndex a)
    {
        var c = new TableIndexDefinition(a.TextRange)
        {
            IdentifierName = ToInternalFullName(a.Name)
        };
        c.KeyColumns.AddRange(a.Columns.Select(ToBaseSortItem));

        return c;
    }

    /// <summary>
    /// Builds an Omni index whose Columns list holds the key columns first, followed by include
    /// columns wrapped as sortable expressions so both fit one array.
    /// </summary>
    internal Omni.TableIndex ToOmniTableIndex(TableIndexDefinition a)
    {
        var d = a.KeyColumns.Select(ToOmniSortItem);
        var e = a.IncludeColumns.Select(WrapAsDescendableExpression);
        // Union keeps key columns ahead of include columns and drops any element equal to one
        // already yielded, so the result can be shorter than the two lists combined.
        var f = new Omni.TableIndex(a.TextRange)
        {
            Type = ToOmniIndexType(a.GetIndexType()),
            Name = ToOmniFullName(a.IdentifierName),
            Columns = d.Union(e).ToArray()
        };
        return f;
    }

    /// <summary>
    /// Reads the sample clause from the reference's Owner slot and the temporal clause from its
    /// Schema slot; ToBaseTableNameAlias writes the sample back into Owner.
    /// </summary>
    internal Omni.TableNameAlias ToOmniTableNameAlias(NamedObjectReference a)
    {
        var c = new Omni.TableNameAlias(a.TextRange)
        {
            Name = ToOmniFullName(a.Name),
            Alias = ToOmniIdentifier(a.Alias),
            TableSample = ToOmniTableSampleClause(a.Owner),
            Temporal = BuildTemporalClause(a.Schema)
        };
        return c;
    }

    /// <summary>
    /// Flattens a SQL Server SYSTEM_TIME period into an Omni temporal clause with at most three
    /// expressions: AsOf, FromTime and ToTime. A null period means the table has no temporal
    /// clause, so null is returned.
    /// </summary>
    private Omni.TemporalClause BuildTemporalClause(SystemTimePeriod a)
    {
        if (a == null)
            return null;
        var c = new Omni.TemporalClause(a.TextRange);
        // Unknown period types become Invalid instead of throwing, so later stages decide how to
        // report them.
        switch (a.GetPeriodType())
        {
            case Parser.TSQL.Base.SystemTimeType.All:
                c.Type = Omni.TemporalClauseType.All;
                break;
            case Parser.TSQL.Base.SystemTimeType.AsOf:
                c.Type = Omni.TemporalClauseType.AsOf;
                break;
            case Parser.TSQL.Base.SystemTimeType.Between:
                c.Type = Omni.TemporalClauseType.Between;
                break;
            case Parser.TSQL.Base.SystemTimeType.ContainedIn:
                c.Type = Omni.TemporalClauseType.ContainedIn;
                break;
            case Parser.TSQL.Base.SystemTimeType.FromTo:
                c.Type = Omni.TemporalClauseType.FromTo;
                break;
            default:
                c.Type = Omni.TemporalClauseType.Invalid;
                break;
        }
        // Only StartColumn feeds AsOf; it stays null when that slot is empty.
        c.AsOf = a.StartColumn != null ? ToOmniExpression(a.StartColumn) : null;
        // FromTime takes the first non-null of PeriodStart, EndColumn and HistoryTable. For
        // example, a period with PeriodStart null and EndColumn set takes its lower bound from
        // EndColumn.
        c.FromTime = a.PeriodStart != null ? ToOmniExpression(a.PeriodStart)
            : a.EndColumn != null ? ToOmniExpression(a.EndColumn)
            : a.HistoryTable != null ? ToOmniExpression(a.HistoryTable)
            : null;
        // ToTime likewise takes the first non-null of PeriodEnd, RetentionPeriod and PeriodName,
        // so at most one of these slots is represented.
        c.ToTime = a.PeriodEnd != null ? ToOmniExpression(a.PeriodEnd)
            : a.RetentionPeriod != null ? ToOmniExpression(a.RetentionPeriod)
            : a.PeriodName != null ? ToOmniExpression(a.PeriodName)
            : null;
        return c;
    }

    /// <summary>
    /// Reverse of ToOmniTableNameAlias for the name, alias and sample; the sample clause is stored
    /// in the Owner slot.
    /// </summary>
    internal NamedObjectReference ToBaseTableNameAlias(Omni.TableNameAlias a)
    {
        var c = new NamedObjectReference(a.TextRange);
        c.Name = ToInternalFullName(a.Name);
        c.Alias = ToTsqlIdentifier(a.Alias);
        c.Owner = ToBaseTableSampleClause(a.TableSample);
        return c;
    }

    /// <summary>
    /// Converts TABLESAMPLE, including size, REPEATABLE seed and sample unit; a null clause maps to
    /// null. The Omni System flag is taken from the node's repeatable flag.
    /// </summary>
    internal Omni.TableSampleClause ToOmniTableSampleClause(TableSampleNode a)
    {
        if (a == null)
            return null;
        var c = new Omni.TableSampleClause(a.TextRange);
        c.Number = ToOmniExpression(a.SizeNode);
        c.RepeatableExpression = ToOmniExpression(a.SeedNode);
        c.System = a.GetIsRepeatable();
        // Each unit maps one to one; a value outside Invalid, Percent and Rows throws
        // ArgumentOutOfRangeException naming TableSampleType, so a new enum member has to be added
        // here before it can be converted.
        switch (a.GetSampleType())
        {
            case Parser.TSQL.Base.TableSampleType.Invalid:
                c.Type = Parser.Omni.TableSampleType.Invalid;
                break;
            case Parser.TSQL.Base.TableSampleType.Percent:
                c.Type = Parser.Omni.TableSampleType.Percent;
                break;
            case Parser.TSQL.Base.TableSampleType.Rows:
                c.Type = Parser.Omni.TableSampleType.Rows;
                break;
            default:
                throw new ArgumentOutOfRangeException("TableSampleType", a.GetSampleType(), (string)null);
        }
        return c;
    }

    /// <summary>
    /// Inverse of ToOmniTableSampleClause: Number becomes the size, RepeatableExpression the seed,
    /// and System sets the repeatable flag. A null clause maps to null.
    /// </summary>
    internal TableSampleNode ToBaseTableSampleClause(Omni.TableSampleClause a)
    {
        if (a == null)
            return null;
        var c = new TableSampleNode(a.TextRange);
        c.SizeNode = TranslateExpression(a.Number);
        c.SeedNode = TranslateExpression(a.RepeatableExpression);
        c.SetIsRepeatable(a.System);
        // Same one-to-one unit mapping as the reverse direction; unrecognised Omni values throw
        // rather than silently defaulting.
        switch (a.Type)
        {
            case Parser.Omni.TableSampleType.Invalid:
                c.SetSampleType(Parser.TSQL.Base.TableSampleType.Invalid);
                break;
            case Parser.Omni.TableSampleType.Percent:
                c.SetSampleType(Parser.TSQL.Base.TableSampleType.Percent);
                break;
            case Parser.Omni.TableSampleType.Rows:
                c.SetSampleType(Parser.TSQL.Base.TableSampleType.Rows);
                break;
            default:
                throw new ArgumentOutOfRangeException("TableSampleType", a.Type, (string)null);
        }
        return c;
    }
}
