/*
 * Converts between the dialect syntax tree and the shared Omni tree, in both directions.
 * Assignment items and simple CASE have paired methods that mirror each other. Aggregate and
 * window calls are routed by function name and argument shape, and whole statements by node type.
 * Child expressions go to TranslateExpression when building dialect nodes and to ToOmniExpression
 * when building Omni nodes, so each method builds only its own node and copies the source text
 * range onto it. TranspilationException and NotImplementedException pass out of ConvertStatement2
 * unchanged, while every other exception is wrapped.
 */
using System;
using System.Collections.Generic;
using Omni = Parser.Omni; using Parser.Omni; using Parser.Omni.Ast; using Parser.Base; using System.Linq;

internal partial class AstConverter
{
    /// <summary>
    /// Builds a dialect assignment from an Omni set-clause item. It takes the single target name
    /// and the single value expression, then copies the operator kind across. ToOmniSetClauseItem
    /// is its inverse.
    /// </summary>
    internal AssignmentNode5 ToTsqlSetClauseItem(Omni.Ast.SetClauseItem o)
    {
        // An item holding several targets or several values, such as two names assigned from two
        // expressions, cannot be split into one assignment node, so it is rejected before anything
        // is built.
        if (o.TargetNames.Length != 1 || o.Expressions.Length != 1) 
            throw new TranspilationException("Currently only single target/expression set clause items are supported in transpilation, please write your statement to use a single assignment.");
        
        var ret = new AssignmentNode5(o.TextRange)
        {
            Target = ToInternalFullName(o.TargetNames[0]),
            Value = TranslateExpression(o.Expressions[0])
        };
        // The operator kind is applied through a setter call after construction instead of in the
        // initializer, and is translated between the two enum families by
        // ToTsqlAssignmentOperatorType.
        ret.SetOperatorType(ToTsqlAssignmentOperatorType(o.OperatorType));
        return ret;
    }

    /// <summary>
    /// The reverse mapping always produces a column-expression item with exactly one target and one
    /// expression, so its output always passes the single-item check in ToTsqlSetClauseItem.
    /// </summary>
    internal Omni.Ast.SetClauseItem ToOmniSetClauseItem(AssignmentNode5 t)
    {
        return new Omni.Ast.SetClauseItem(t.TextRange)
        {
            Type = Omni.SetAssignItemType.ColumnExpression,
            TargetNames = [ToOmniFullName(t.Target)],
            Expressions = [ToOmniExpression(t.Value)],
            OperatorType = ToOmniAssignmentOperatorType(t.GetOperatorType())
        };
    }

    /// <summary>
    /// Chooses a dialect node for an Omni function call by trying four cases in order. First come
    /// named window functions with a dedicated node, then other window calls with at most one
    /// argument, then STRING_AGG without OVER. Every remaining call becomes a generic options node
    /// whose arguments are wrapped one by one.
    /// </summary>
    internal SqlExpression ToTsqlSetFunctionExpression(Omni.Ast.SetFunctionExpression o)
    {
        // This branch runs only when OVER is present and the function has a name. Names that match
        // none of the compared strings fall through to the generic window case below.
        if (o is { Over: not null } && o.Name?.Name is { } name)
        {
            var windowExpression = ToBaseOverClause(o.Over);
            // Upper-casing with the invariant culture makes the name comparisons case-insensitive
            // and independent of the current locale.
            var upperName = name.ToUpperInvariant();

            if (upperName == StringResolver.GetString(-322566820))
            {
                return new AliasedNode(o.TextRange)
                {
                    Body = windowExpression
                };
            }
            if (upperName == StringResolver.GetString(-322440200))
            {
                return new AstLeafNode(o.TextRange)
                {
                    Body = windowExpression
                };
            }
            if (upperName == StringResolver.GetString(-322567306))
            {
                return new PlaceholderNode7(o.TextRange)
                {
                    Body = windowExpression
                };
            }
            // In the positional branches, arguments fill node properties in order. Missing
            // arguments leave their properties null, and arguments past the last handled index are
            // dropped.
            if (upperName == StringResolver.GetString(-322438034))
            {
                var ret = new WrappedOperandNode(o.TextRange)
                {
                    Body = windowExpression
                };
                if (o.Expressions is { Length: > 0 })
                {
                    ret.Operand = TranslateExpression(o.Expressions[0]);
                }
                return ret;
            }
            // For example, with two arguments FirstChild and ThirdChild are filled, FourthChild
            // stays null, and the OVER clause always goes to SecondChild.
            if (upperName == StringResolver.GetString(-322440633))
            {
                var ret = new ChildQuadNode(o.TextRange)
                {
                    SecondChild = windowExpression
                };
                if (o.Expressions is { Length: > 0 })
                {
                    ret.FirstChild = TranslateExpression(o.Expressions[0]);
                }
                if (o.Expressions is { Length: > 1 })
                {
                    ret.ThirdChild = TranslateExpression(o.Expressions[1]);
                }
                if (o.Expressions is { Length: > 2 })
                {
                    ret.FourthChild = TranslateExpression(o.Expressions[2]);
                }
                return ret;
            }
            // The first three arguments go to Condition, ElseBranch and Finalizer in that order,
            // and the translated OVER clause goes to Body.
            if (upperName == StringResolver.GetString(-322440624))
            {
                var ret = new ScopedBlock(o.TextRange)
                {
                    Body = windowExpression
                };
                if (o.Expressions is { Length: > 0 })
                {
                    ret.Condition = TranslateExpression(o.Expressions[0]);
                }
                if (o.Expressions is { Length: > 1 })
                {
                    ret.ElseBranch = TranslateExpression(o.Expressions[1]);
                }
                if (o.Expressions is { Length: > 2 })
                {
                    ret.Finalizer = TranslateExpression(o.Expressions[2]);
                }
                return ret;
            }
            if (upperName == StringResolver.GetString(-322440579))
            {
                var ret = new ComparisonNode2(o.TextRange)
                {
                    Left = windowExpression
                };
                if (o.Expressions is { Length: > 0 })
                {
                    ret.Right = TranslateExpression(o.Expressions[0]);
                }
                return ret;
            }
            if (upperName == StringResolver.GetString(-322440669))
            {
                var ret = new ColumnDefinitionNode5(o.TextRange)
                {
                    ColumnName = windowExpression
                };
                if (o.Expressions is { Length: > 0 })
                {
                    ret.DataType = TranslateExpression(o.Expressions[0]);
                }
                return ret;
            }
        }

        // This case catches window calls whose name was not handled above, or whose name is null,
        // provided they have no arguments or exactly one. A window call with two or more arguments
        // and an unhandled name skips this case and reaches the generic path at the end.
        if (o is { Over: not null } && o.Expressions is null or { Length: <= 1 })
        {
            var upperName = o.Name?.Name?.ToUpperInvariant();
            // For the two names compared here a DISTINCT keyword is not carried over, so their
            // flag below is always false.
            var ignoresDistinct = upperName == StringResolver.GetString(-322440597) || upperName == StringResolver.GetString(-322566353);
            // Right is set only when there is exactly one argument. With no arguments it stays
            // null, and the OVER clause is translated into Modifier.
            var distinctOver = new ExtendedStatement(o.TextRange)
            {
                Left = ToTsqlIdentifier(o.Name),
                Right = o.Expressions is { Length: 1 } ? TranslateExpression(o.Expressions[0]) : null,
                Modifier = ToBaseOverClause(o.Over)
            };
            // The flag is true only for a DISTINCT call whose name is not one of the two exempt
            // names. For example, an exempt name called with DISTINCT yields false.
            distinctOver.SetIsAll(o.Distinction == DistinctionType.Distinct && !ignoresDistinct);
            return distinctOver;
        }
        
        // Only STRING_AGG calls without OVER and with at least one argument take this path. The
        // name comparison ignores case.
        if (o is not {Over: not null} && o.Name?.Name is {} hasWithinGroupName && hasWithinGroupName.Equals("STRING_AGG", StringComparison.OrdinalIgnoreCase)
                                      && o.Expressions is { Length: >= 1 } )
        {
            // When no separator argument is given, an empty string literal spanning the call's
            // text range is used, so Right is never null here.
            var stringAgg = new BinaryConditionNode(o.TextRange)
            {
                Left = TranslateExpression(o.Expressions[0]),
                Right = o.Expressions.Length > 1 ?  TranslateExpression(o.Expressions[1]) : new QuotedStringLiteral(string.Empty, o.TextRange)
            };
            // Only a WITHIN GROUP clause that has at least one ORDER BY item produces an ordering
            // list. Otherwise Operator stays unset.
            if (o.WithinGroup?.OrderBy is { Items.Length: > 0 } order)
            {
                var orderBy = new FlaggedListNode(o.WithinGroup.OrderBy.TextRange);
                
                foreach (var item in order.Items)
                {
                    // Only the expression of each ordering item is translated and added, in the
                    // original order.
                    orderBy.Items.Add(TranslateExpression(item.GetSingleExpression()));
                }
                
                stringAgg.Operator = orderBy;
            }

            return stringAgg;
        }
        
        // Generic fallback path. The name goes through ToTsqlIdentifier and then
        // NodeExtensions.ToIdentifier, and it stays null when the first conversion returns null.
        var functionName = ToTsqlIdentifier(o.Name);
        var ret2 = new QueryOptionsNode(o.TextRange)
        {
            Name = functionName == null ? null : NodeExtensions.ToIdentifier(functionName)
        };
        // The enabled flag marks a call with no arguments, which covers both a null array and an
        // empty one.
        ret2.SetIsEnabled(o.Expressions is null or {Length: 0});
        
        // DISTINCT is recorded only on the first wrapped argument. For example, a DISTINCT call
        // with arguments a and b produces a negated wrapper for a and a plain wrapper for b.
        var anyDistinct = o.Distinction == DistinctionType.Distinct;
        var expressions = o.Expressions??[];
        for (int i = 0; i < expressions.Length; i++)
        {
             var inner = new WrappedNode6(expressions[i].TextRange)
             {
                 Operand = TranslateExpression(expressions[i])
             };
             inner.SetNegated(anyDistinct && i == 0);
             ret2.Options.Add(inner);
        }

        return ret2;
    }

    /// <summary>
    /// Maps each dialect on/off option kind to the Omni kind with the same name. Any value not
    /// listed throws ArgumentOutOfRangeException, so adding a new dialect option requires a new arm
    /// here.
    /// </summary>
    internal Omni.Ast.SetOnOffItem ToOmniSetOnOffItem(SetOnOffOption t)
    {
        var ret = new Omni.Ast.SetOnOffItem(t.TextRange);
        ret.Type = t.GetItemType() switch
        {
            Parser.TSQL.Base.SetOnOffItemType.AnsiDefaults => SetOnOffItemType.AnsiDefaults,
            Parser.TSQL.Base.SetOnOffItemType.AnsiNullDefaultOff => SetOnOffItemType.AnsiNullDefaultOff,
            Parser.TSQL.Base.SetOnOffItemType.AnsiNullDefaultOn => SetOnOffItemType.AnsiNullDefaultOn,
            Parser.TSQL.Base.SetOnOffItemType.AnsiNulls => SetOnOffItemType.AnsiNulls,
            Parser.TSQL.Base.SetOnOffItemType.AnsiPadding => SetOnOffItemType.AnsiPadding,
            Parser.TSQL.Base.SetOnOffItemType.AnsiWarnings => SetOnOffItemType.AnsiWarnings,
            Parser.TSQL.Base.SetOnOffItemType.ArithAbort => SetOnOffItemType.ArithAbort,
            Parser.TSQL.Base.SetOnOffItemType.ArithIgnore => SetOnOffItemType.ArithIgnore,
            Parser.TSQL.Base.SetOnOffItemType.ConcatNullYieldsNull => SetOnOffItemType.ConcatNullYieldsNull,
            Parser.TSQL.Base.SetOnOffItemType.CursorCloseOnCommit => SetOnOffItemType.CursorCloseOnCommit,
            Parser.TSQL.Base.SetOnOffItemType.FmtOnly => SetOnOffItemType.FmtOnly,
            Parser.TSQL.Base.SetOnOffItemType.ForcePlan => SetOnOffItemType.ForcePlan,
            Parser.TSQL.Base.SetOnOffItemType.ImplicitTransactions => SetOnOffItemType.ImplicitTransactions,
            Parser.TSQL.Base.SetOnOffItemType.NoCount => SetOnOffItemType.NoCount,
            Parser.TSQL.Base.SetOnOffItemType.NoExec => SetOnOffItemType.NoExec,
            Parser.TSQL.Base.SetOnOffItemType.NumericRoundAbort => SetOnOffItemType.NumericRoundAbort,
            Parser.TSQL.Base.SetOnOffItemType.ParseOnly => SetOnOffItemType.ParseOnly,
            Parser.TSQL.Base.SetOnOffItemType.QuotedIdentifier => SetOnOffItemType.QuotedIdentifier,
            Parser.TSQL.Base.SetOnOffItemType.RemoteProcTransactions => SetOnOffItemType.RemoteProcTransactions,
            Parser.TSQL.Base.SetOnOffItemType.ShowPlanAll => SetOnOffItemType.ShowPlanAll,
            Parser.TSQL.Base.SetOnOffItemType.ShowPlanText => SetOnOffItemType.ShowPlanText,
            Parser.TSQL.Base.SetOnOffItemType.ShowPlanXml => SetOnOffItemType.ShowPlanXml,
            Parser.TSQL.Base.SetOnOffItemType.XactAbort => SetOnOffItemType.XactAbort,
            _ => throw new ArgumentOutOfRangeException("parser.TSQL.Base.SetOnOffItemType", t.GetItemType(), null)
        };
        return ret;
    }

    /// <summary>
    /// Maps an Omni on/off option back to the dialect option of the same name; both enums list the
    /// same names.
    /// </summary>
    internal SetOnOffOption ToInternalSetOnOffItem(Omni.Ast.SetOnOffItem t)
    {
        var ret = new SetOnOffOption(t.TextRange);
        ret.SetItemType(Enum.Parse<Parser.TSQL.Base.SetOnOffItemType>(t.Type.ToString()));
        return ret;
    }

    /// <summary>
    /// Pairs the Omni conditions and results into the two parallel lists of the case node. The n-th
    /// WHEN stays matched with the n-th THEN only because both are appended in their original
    /// order.
    /// </summary>
    internal CaseExpression2 ToInternalSimpleCase(Omni.Ast.SimpleCaseExpression o)
    {
        // The selector is stored in ElseExpression and the else result in OperandExpression.
        // ToOmniSimpleCase reads them back the same way, so a round trip keeps each value in its
        // original place.
        var ret = new CaseExpression2(o.TextRange)
        {
            ElseExpression = TranslateExpression(o.Selector),
            OperandExpression = TranslateExpression(o.ElseResult)
        };
        ret.WhenExpressions.AddRange(o.Conditions.Select(TranslateExpression));
        ret.ThenExpressions.AddRange(o.Results.Select(TranslateExpression));
        return ret;
    }

    /// <summary>
    /// Rebuilds the Omni CASE from the two parallel lists, keeping their order, and reads the
    /// selector and else result from the same properties ToInternalSimpleCase wrote them to.
    /// </summary>
    internal Omni.Ast.SimpleCaseExpression ToOmniSimpleCase(CaseExpression2 t)
    {
        return new Omni.Ast.SimpleCaseExpression(t.TextRange)
        {
            Selector = ToOmniExpression(t.ElseExpression),
            Conditions = t.WhenExpressions.Select(ToOmniExpression).ToArray(),
            Results = t.ThenExpressions.Select(ToOmniExpression).ToArray(),
            ElseResult = ToOmniExpression(t.OperandExpression)
        };
    }

    /// <summary>
    /// Dispatches a dialect statement to its Omni converter by runtime type, and returns null for
    /// null input. Some statement kinds are deliberately turned into NullStatement so that they
    /// produce no output instead of failing.
    /// </summary>
    public virtual Omni.Ast.Statement? ConvertStatement2(Parser.TSQL.Base.Ast.Statement? t)
    {
        Omni.Ast.Statement? ret;
        // The try block covers every converter called from the switch, so a failure deep in any
        // nested conversion surfaces through the catch below.
        try
        {
            // Arms are tested from top to bottom. The SetStatement arm that requires both a select
            // name and a cursor literal must stay above the plain SetStatement arm, because the
            // plain arm would otherwise take every SetStatement. For AlterTableStatement3,
            // constraint and lock-escalation changes and an ALTER TABLE read as text (no alter
            // type) yield NullStatement, and enable or disable
            // trigger yields a node with an empty trigger-name list. Two node kinds throw
            // TranspilationNotImplementedException, and any unlisted type throws
            // NotImplementedException carrying its node name.
            ret = t switch
            {
                null => null,
                PlainStatement2 match => ToOmniBreak(match),
                StatementBlock3 match => ToOmniBlock(match),
                BoolOptionStatement match => ToOmniBeginTran(match),
                CheckpointStatement match => ToOmniCheckpoint(match),
                FlaggedStatement2 match => ToOmniCloseCursor(match),
                CommentStatement2 match => ToOmniComment(match),
                CompoundStatement5 or RestoreStatement => new NullStatement(t.TextRange),
                CommitTransaction match => ToOmniCommitTran(match),
                PlainStatement match => ToOmniContinue(match),
                CreateStatementNode match => ToOmniCreateLogin(match),
                TwoBranchStatement match => ToOmniCreateRole(match),
                CreateSynonymStatement match => ToOmniCreateSynonym(match),
                CreateUserTypeStatement match => ToOmniCreateUser(match),
                DbccStatement2 match => ToOmniDbcc(match),
                ComparisonStatement match => ToOmniDeallocateCursor(match),
                DeclareVariableStatement match => ToOmniCursorDeclaration(match),
                DeleteStatement match => ToOmniDelete(match),
                TriggerStatement match => ToOmniDisableTrigger(match),
                OptionStatement2 match => ToOmniDropDatabase(match),
                DropIndexStatement match => ToOmniDropIndex(match),
                ItemListStatement3 match => ToOmniDropProcedure(match),
                DropStatement match => ToOmniDropTable(match),
                DropTriggerStatement match => ToOmniDropTrigger(match),
                OptionalStatement2 match => ToOmniDropType(match),
                FlaggedStatement3 match => ToOmniDropUser(match),
                OptionStatement match => ToOmniDropView(match),
                TriggerStatement4 match => ToOmniEnableTrigger(match),
                ExecuteAsStatement match => ToOmniStatement(match),
                FetchStatement match => ToOmniFetchCursor(match),
                ExpressionStatement3 match => RestoreGoto(match),
                PrivilegeStatement3 match => RestoreGrant(match),
                IfElseStatement match => ToOmniIfStatement(match),
                InsertStatement match => ToOmniInsert(match),
                SingleChildStatement4 match => ToOmniLabel(match),
                MergeStatement8 match => ToOmniMerge(match),
                EmptyStatement match => ToOmniNullStatement(match),
                NegatableStatement match => ToOmniOpenCursor(match),
                StatementList match => ToOmniPrint(match),
                RaiseErrorStatement match => ConvertRaisErrorFromBase(match),
                FlaggedStatement4 match => ConvertReconfigureFromBase(match),
                SingleExpressionStatement match => ConvertReturnFromBase(match),
                EmptyStatementNode match => ConvertRevertFromBase(match),
                GrantStatement3 match => ConvertRevokeFromBase(match),
                PrintStatement match => ConvertRollbackTranFromBase(match),
                SingleChildStatement5 match => ConvertSavepointFromBase(match),
                SelectStatement match => ToOmniSelect(match),
                SetStatement { SecondOperand: { Name: { } select }, LanguageLiteral: { } cursor } match => new Omni.Ast.OpenFor(match.TextRange)
                {
                    Cursor = ToOmniIdentifier(cursor).AsFullName(),
                    Select = ToOmniSelect(select)
                },
                SetStatement match => ToOmniSetOption(match),
                CompoundStatement2 match => ToOmniTruncateStatement(match),
                UpdateStatement2 match => ToOmniUpdate(match),
                ContainerStatement match => ToOmniUpdateStatistics(match),
                TableActionStatement match => ToOmniUseDatabase(match),
                WaitForStatement match => ToOmniWaitFor(match),
                ConditionalStatement7 match => ToOmniWhile(match),
                CompoundStatement8 match => ToOmniAlterProcedure(match),
                CreateProcedureStatement match => ToOmniCreateProcedure(match),
                CreateFunctionStatement2 match => ToOmniCreateFunction(match),
                AlterRoleStatement match => ToOmniAlterRole(match),
                AlterTableStatement3 match => match.GetAlterType() switch
                {
                    Parser.TSQL.Base.AlterTableType.Constraint => new NullStatement(match.TextRange),
                    Parser.TSQL.Base.AlterTableType.DisableTrigger => new Omni.Ast.DisableTrigger(match.TextRange)
                    {
                        OnObject = ToOmniFullName(match.TableName),
                        TriggerNames = []
                    },
                    Parser.TSQL.Base.AlterTableType.EnableTrigger => new Omni.Ast.EnableTrigger(match.TextRange)
                    {
                        OnObject = ToOmniFullName(match.TableName),
                        TriggerNames = []
                    },
                    Parser.TSQL.Base.AlterTableType.SetLockEscalation or Parser.TSQL.Base.AlterTableType.Invalid => new NullStatement(match.TextRange),
                    _ => ToOmniAlterTable(match)
                },
                AlterDatabaseStatement => new NullStatement(t.TextRange),
                SkipStatementNode match => new Omni.Ast.DropRole(match.TextRange)
                {
                    Names = [ToOmniIdentifier(match.Expression)]
                },
                TableDefinitionStatement2 => new NullStatement(t.TextRange),
                SingleExpressionStatement2 match => new Omni.Ast.DropSchema(match.TextRange)
                {
                    Names = [ToOmniIdentifier(match.Expression)]
                },
                CreateFunctionStatement match => ToOmniCreateFunction(match),
                TriggerStatement2 match => ToOmniAlterTrigger(match),
                CreateTriggerStatement match => ConvertCreateTrigger(match),
                FlaggedStatement5 match => ToOmniAlterView(match),
                CreateViewStatement3 match => ToOmniCreateView(match),
                PassThroughStatement match => ToOmniBatchTerminator(match),
                StatementAndBlockNode match => ToOmniBeginAtomic(match),
                BlockStatement match => ToOmniBeginTryCatch(match),
                WrapperStatement3 match => ToOmniParenthesizedStatement(match),
                DelimitedStatement match => ToOmniThrow(match),
                CreateSequenceStatement2 match => ToOmniCreateSequence(match),
                ConstraintListStatement match => ToOmniAlterSequence(match),
                AlterIndexStatement match => ToOmniAlterIndex(match),
                SchemaTransferStatement match => ToOmniAlterSchemaTransfer(match),
                TableListStatement match => ToOmniDropSequence(match),
                PairStatement match => ToOmniCreateSchema(match),
                BlockStatement4 match => ToOmniDropFunction(match),
                AlterPartitionFunctionNode or SetStatement3 => throw new TranspilationNotImplementedException(t.NodeName, t.TextRange, "Potential pending implementation"),
                _ => throw new NotImplementedException(t.NodeName + StringResolver.GetString(-322440166))
            };
        }
        catch (Exception ex) when (ex is not NotImplementedException and not TranspilationException)
        {
            // Any other exception is rethrown with the converter's runtime type name, the original
            // message and its stack trace folded into the text. The original exception is kept as
            // the inner exception.
            throw new Exception($"{GetType().Name}{StringResolver.GetString(-322440159)}{ex.Message}{StringResolver.GetString(-322440074)}{ex.StackTrace}", ex);
        }
        return ret;
    }
}
