/*
 * Converts the GROUP BY, identifier, IF, IN, INSERT, literal, null-test, distinct-from, JSON-test
 * and set-operator nodes between the T-SQL parse tree and the Omni tree, with one method for each
 * direction. Converters call the shared ToOmniExpression and TranslateExpression for child
 * expressions, so each method handles only its own node's shape. Grouping nests in three levels,
 * from a grouping-sets list to its items to their column lists, and the two directions walk the
 * same chain. T-SQL INSERT nodes keep their parts in fields whose names differ from the Omni ones.
 * ToTsqlInserts, SplitMultiTableInsert and BuildInsertForItem together turn one multi-table Omni
 * insert into several single-table T-SQL inserts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Omni = Parser.Omni;

internal partial class AstConverter
{
    /// <summary>
    /// Chooses one of four shapes, checked in this order: a grouping-sets list, an unsupported
    /// grouping-sets clause type, WITH CUBE/ROLLUP, and otherwise a plain list of items. The first
    /// three each produce a clause with exactly one item. A null node gives null.
    /// </summary>
    internal Omni.Ast.GroupByClause ToOmniGroupByClause(GroupByClause2 node)
    {
        if (node == null)
        {
            return null;
        }

        // The node's HavingClause, when present, is read as the grouping-sets option list. Its
        // result wraps the whole list in a single GroupingSets item.
        var groupingSetsClause = node.HavingClause;
        if (groupingSetsClause != null)
        {
            var groupingSetsClauseItem = new Omni.Ast.GroupByClauseItem(node.TextRange)
            {
                Type = Omni.GroupByClauseItemType.GroupingSets,
                Grouping = ToOmniGroupingSetsClause(groupingSetsClause),
            };

            return
                new Omni.Ast.GroupByClause(node.TextRange)
                {
                    Items = new[] { groupingSetsClauseItem }
                };
        }

        // This is reached only when no option list was found but the clause still reports a
        // grouping-sets type. Such input fails instead of being treated as plain items.
        if (node.GetClauseType() == global::Parser.TSQL.Base.GroupByClauseType.GroupingSets)
        {
            throw new TranspilationNotImplementedException("group by grouping sets does not implemented yet.");
        }

        // With WITH CUBE or WITH ROLLUP, every GROUP BY expression goes into one RollupCube item
        // instead of separate items. For example, GROUP BY a, b WITH ROLLUP becomes one Rollup
        // item with the parameters [a, b].
        if (node.GetWithOption() == global::Parser.TSQL.Base.GroupByWith.Cube || node.GetWithOption() == global::Parser.TSQL.Base.GroupByWith.Rollup)
        {
            var type = node.GetWithOption() == global::Parser.TSQL.Base.GroupByWith.Cube
                ? Omni.GroupByClauseItemType.Cube
                : Omni.GroupByClauseItemType.Rollup;

            // Expressions that convert to null are dropped, so the parameter count can be smaller
            // than node.Items.
            var rollupCube =
                new Omni.Ast.RollupCubeClause(node.TextRange)
                {
                    Rollup = node.GetWithOption() == global::Parser.TSQL.Base.GroupByWith.Rollup,

                    Parameters = node.Items
                        .Select(ToScalarExpression)
                        .Where(by => by != null)
                        .ToArray()
                };

            var groupByClauseItem = new Omni.Ast.GroupByClauseItem(node.TextRange)
            {
                Type = type,
                RollupCube = rollupCube
            };

            return new Omni.Ast.GroupByClause(node.TextRange)
            {
                Items = new[] { groupByClauseItem }
            };
        }

        return new Omni.Ast.GroupByClause(node.TextRange)
        {
            Items = node.Items
                .Select(ToOmniGroupByItem)
                .ToArray()
        };

    }

    /// <summary>
    /// Each option in the list becomes one grouping-sets item, in source order.
    /// </summary>
    private Omni.Ast.GroupingSetsClause ToOmniGroupingSetsClause(OptionListNode clause) =>
        new Omni.Ast.GroupingSetsClause(clause.TextRange)
        {
            Items = clause.Items.Select(ToGroupingSetsItem).ToArray(),
        };

    /// <summary>
    /// Fills exactly one of three slots on the T-SQL item. Order holds a rollup/cube list, Filter
    /// holds grouping sets and Expression holds a single expression. ToOmniGroupByItem reads the
    /// same slots back in the same priority.
    /// </summary>
    internal GroupByItem ToTsqlGroupByItem(Omni.Ast.GroupByClauseItem node)
    {
        var res =
            new GroupByItem(node.TextRange);

        res.SetItemType(ToTsqlGroupByItemType(node.Type));

        var clauseType = res;
        var rollupCube = node.RollupCube;
        if (rollupCube != null)
        {
            var rollupCubeClause =
                new FlaggedChildListNode(rollupCube.TextRange);

            // The flag is the only thing that tells ROLLUP (true) from CUBE (false), because both
            // map to the same T-SQL item type.
            rollupCubeClause.SetFlag(rollupCube.Rollup);

            var rollupCube1 = rollupCubeClause;
            var parameters = rollupCube.Parameters;
            // With a null or empty parameter array the list stays empty. Parameters that translate
            // to null are skipped.
            if (parameters != null && parameters.Length > 0)
            {
                rollupCube1.Items.AddRange(
                    parameters
                        .Select(TranslateExpression)
                        .Where(by => by != null)
                );
            }

            clauseType.Order = rollupCube1;
        }
        else
        {
            // Grouping sets are used only when no rollup/cube clause exists; otherwise the item
            // falls back to its single expression.
            var grouping = node.Grouping;
            if (grouping != null)
            {
                clauseType.Filter = this.ToTsqlGroupingSetsGroup(grouping);
            }
            else
            {
                clauseType.Expression = TranslateExpression(node.Expression);
            }
        }

        return clauseType;


    }
    /// <summary>
    /// Rollup and Cube both collapse to RollupCube, so the flag set in ToTsqlGroupByItem has to
    /// carry the difference. Any unlisted value falls back to Expression.
    /// </summary>
    private static global::Parser.TSQL.Base.GroupByClauseItemType ToTsqlGroupByItemType(Omni.GroupByClauseItemType type)
    {
        return type switch
        {
            Omni.GroupByClauseItemType.SingleExpression => global::Parser.TSQL.Base.GroupByClauseItemType.Expression,
            Omni.GroupByClauseItemType.Rollup => global::Parser.TSQL.Base.GroupByClauseItemType.RollupCube,
            Omni.GroupByClauseItemType.Cube => global::Parser.TSQL.Base.GroupByClauseItemType.RollupCube,
            Omni.GroupByClauseItemType.GroupingSets => global::Parser.TSQL.Base.GroupByClauseItemType.GroupingSets,
            _ => global::Parser.TSQL.Base.GroupByClauseItemType.Expression
        };
    }

    internal Omni.Ast.GroupByClauseItem ToOmniGroupByItem(GroupByItem node)
    {
        // The type of the object in the slot decides the kind. A CompositeNode in Filter means
        // grouping sets and a FlaggedChildListNode in Order means rollup/cube. Anything else is
        // read as a single expression.
        if (node.Filter is CompositeNode groupingSetsClause)
        {
            var groupingSetsClauseItem = new Omni.Ast.GroupByClauseItem(node.TextRange)
            {
                Type = Omni.GroupByClauseItemType.GroupingSets,
                Grouping = ToOmniGroupingSetsGroup(groupingSetsClause)
            };

            return groupingSetsClauseItem;
        }

        if (node.Order is FlaggedChildListNode rollupCubeClause)
        {
            // A true flag means ROLLUP and false means CUBE, matching how ToTsqlGroupByItem sets
            // it.
            var type = rollupCubeClause.GetFlag()
                ? Omni.GroupByClauseItemType.Rollup
                : Omni.GroupByClauseItemType.Cube;

            return new Omni.Ast.GroupByClauseItem(node.TextRange)
            {
                Type = type,
                RollupCube =
                    new Omni.Ast.RollupCubeClause(rollupCubeClause.TextRange)
                    {
                        Rollup = rollupCubeClause.GetFlag(),
                        Parameters = rollupCubeClause.Items
                            .Select(ToOmniExpression)
                            .Where(it => it != null)
                            .ToArray()
                    }
            };
        }
        else
        {
            return new Omni.Ast.GroupByClauseItem(node.TextRange)
            {
                Expression = ToOmniExpression(node.Expression),
                Type = Omni.GroupByClauseItemType.SingleExpression
            };
        }


    }

    /// <summary>
    /// A null or empty item array gives an empty composite node, not null.
    /// </summary>
    internal CompositeNode ToTsqlGroupingSetsGroup(Omni.Ast.GroupingSetsClause node)
    {
        var res = new CompositeNode(node.TextRange);

        var items = node.Items;
        if (items != null && items.Length > 0)
        {
            foreach (var item in items)
            {
                res.Items.Add(ToTsqlGroupingSetsItem(item));
            }
        }

        return res;
    }

    internal Omni.Ast.GroupingSetsClause ToOmniGroupingSetsGroup(CompositeNode node)
    {
        return new Omni.Ast.GroupingSetsClause(node.TextRange)
        {
            Items = node.Items.Select(ToOmniGroupingSetsItem).ToArray(),
        };

    }

    /// <summary>
    /// Each Omni grouping-columns entry becomes one expression list. Null or empty column arrays
    /// give an empty list.
    /// </summary>
    internal ItemListNode6 ToTsqlGroupingSetsItem(Omni.Ast.GroupingSetsClauseItem node)
    {
        var clause = new ItemListNode6(node.TextRange);

        var columns = node.GroupingColumns;
        if (columns != null && columns.Length > 0)
        {
            foreach (var item in columns)
            {
                clause.Items.Add(ToTsqlGroupingColumns(item));
            }
        }

        return clause;
    }

    internal Omni.Ast.GroupingSetsClauseItem ToOmniGroupingSetsItem(ItemListNode6 node)
    {
        return new Omni.Ast.GroupingSetsClauseItem(node.TextRange)
        {
            GroupingColumns = node.Items.Select(ToOmniGroupingColumns).ToArray()
        };
    }

    internal ExpressionListNode6 ToTsqlGroupingColumns(Omni.Ast.GroupingSetsClauseColumnsItem node)
    {
        var clause = new ExpressionListNode6(node.TextRange);
        var expressions = node.Expressions;
        if (expressions != null && expressions.Length > 0)
        {
            foreach (var expression in expressions)
            {
                // Expressions that translate to null are left out. A set such as (a, x) whose x
                // fails becomes just (a).
                var baseItem = TranslateExpression(expression);
                if (baseItem != null)
                {
                    clause.Items.Add(baseItem);
                }
            }
        }

        return clause;
    }

    internal Omni.Ast.GroupingSetsClauseColumnsItem ToOmniGroupingColumns(ExpressionListNode6 node)
    {
        return new Omni.Ast.GroupingSetsClauseColumnsItem(node.TextRange)
        {
            Expressions = node.Items
                .Select(ToOmniExpression)
                .Where(it => it != null)
                .ToArray()
        };
    }

    /// <summary>
    /// Only the single operand of GROUPING(...) is carried over, in both directions.
    /// </summary>
    internal Omni.Ast.GroupingFunction ToOmniGroupingFunction(SingleOperandNode node)
    {
        return new Omni.Ast.GroupingFunction(node.TextRange) { Expression = ToOmniExpression(node.Operand) };
    }

    internal SingleOperandNode ToTsqlGroupingFunction(Omni.Ast.GroupingFunction node)
    {
        var res = new SingleOperandNode(node.TextRange);
        res.Operand = TranslateExpression(node.Expression);
        return res;
    }

    /// <summary>
    /// The hex text is passed through as written, so no value is parsed or normalised in either
    /// direction.
    /// </summary>
    internal Omni.Ast.HexStringLiteral ToOmniHexString(NamedNode3 node)
    {
        return new Omni.Ast.HexStringLiteral(node.GetName(), node.TextRange);
    }

    internal NamedNode3 ToTsqlHexString(Omni.Ast.HexStringLiteral node)
    {
        return new NamedNode3(node.ValueText, node.TextRange);
    }

    internal Omni.Ast.Identifier ToOmniIdentifier(SimpleName node)
    {
        // The BracketedIdentifier2 arm comes first, and a type pattern never matches null, so null
        // still reaches the null arm and yields null. The name and Info are copied into both Omni
        // kinds.
        return node switch
        {
            BracketedIdentifier2 => new Omni.Ast.QuotedIdentifier(node.TextRange)
            {
                Name = node.Name,
                Info = node.Info,
            },
            null => null,
            _ => new Omni.Ast.Identifier(node.TextRange)
            {
                Name = node.Name,
                Info = node.Info,
            },
        };
    }

    internal SimpleName ToTsqlIdentifier(Omni.Ast.Identifier node)
    {
        if (node == null)
        {
            return null;
        }

        // The variable check runs before the quoted check. An identifier in a variable context
        // therefore always comes out as a plain SimpleName with the variable prefix applied, and
        // loses any brackets.
        if (AllowBareIdentifiers() && IsVariableContext(node.Info))
        {
            var variable = new SimpleName(node.TextRange);
            variable.Name = EnsureVariablePrefix(node.Name);
            return variable;
        }

        // Quoted Omni identifiers become bracketed T-SQL names, and all others become plain names.
        if (node is Omni.Ast.QuotedIdentifier)
        {
            var quoted = new BracketedIdentifier2(node.TextRange);
            quoted.Name = node.Name;
            return quoted;
        }

        var identifier = new SimpleName(node.TextRange);
        identifier.Name = node.Name;
        return identifier;
    }

    internal BracketedIdentifier2 ToTsqlQuotedIdentifier(Omni.Ast.QuotedIdentifier node)
    {
        var res = new BracketedIdentifier2(node.TextRange);
        res.Name = node.Name;
        return res;
    }

    /// <summary>
    /// Wraps one identifier as a single-element descendable expression. Descending is left at its
    /// default value of false.
    /// </summary>
    internal Omni.Ast.DescendableExpression WrapAsDescendableExpression(SimpleName node)
    {
        return new Omni.Ast.DescendableExpression(node.TextRange)
        {
            Expressions = new Omni.Ast.Expression[] { ToOmniIdentifier(node) },
            Descending = default
        };
    }

    /// <summary>
    /// LowerBound supplies the seed and UpperBound the increment of the identity function.
    /// </summary>
    internal Omni.Ast.IdentityFunction ToOmniIdentityFunction(FramePair node)
    {
        return new Omni.Ast.IdentityFunction(node.TextRange)
        {
            Seed = ToOmniExpression(node.LowerBound), Increment = ToOmniExpression(node.UpperBound)
        };
    }

    /// <summary>
    /// Both branches go through ConvertStatement3, so the then and else parts are converted the
    /// same way.
    /// </summary>
    internal Omni.Ast.IfStatement ToOmniIfStatement(IfElseStatement node)
    {
        return new Omni.Ast.IfStatement(node.TextRange)
        {
            Condition = ToOmniExpression(node.Condition), Statements = ConvertStatement3(node.ThenStatement),
            ElseStatements = ConvertStatement3(node.ElseStatement)
        };
    }

    /// <summary>
    /// The then branch is built from all Omni statements through CombineStatements. With exactly
    /// one else statement only the first T-SQL statement it translates to is kept; several else
    /// statements are combined through CombineStatements; with none ElseStatement is null. The
    /// result is always a one-element array.
    /// </summary>
    internal IfElseStatement[] ToTsqlIfStatements(Omni.Ast.IfStatement node)
    {
        var res =
            new IfElseStatement(node.TextRange)
            {
                Condition = TranslateExpression(node.Condition),
                ElseStatement = node.ElseStatements.Length == 0 ? null
                    : node.ElseStatements.Length == 1 ? TranspileStatements(node.ElseStatements[0])[0]
                    : CombineStatements(node.ElseStatements),
                ThenStatement = CombineStatements(node.Statements),
            };
        return new[] { res };
    }

    /// <summary>
    /// Only the text range is carried; no option content is copied in either direction. Null gives
    /// null here.
    /// </summary>
    internal IndexDefinition ToTsqlIndexOption(Omni.Ast.IndexOption node)
    {
        if (node == null)
        {
            return null;
        }

        return new IndexDefinition(node.TextRange);
    }

    internal Omni.Ast.IndexOption ToOmniIndexOption(IndexDefinition node)
    {
        return new Omni.Ast.IndexOption(node.TextRange);
    }

    /// <summary>
    /// One node covers both IN forms. Operator holds the subquery form and Operands holds the list
    /// form; the negated flag gives NOT IN.
    /// </summary>
    internal NegatableConditionNode ToTsqlInPredicate(Omni.Ast.InPredicate node)
    {
        var res =
            new NegatableConditionNode(node.TextRange)
            {
                Left = TranslateExpression(node.Expression),
            };
        res.SetNegated(node.Not);
        res.Operator = this.ToTsqlQueryExpression(node.InQuery);

        // Unlike the grouping converters, this list keeps null translations, so the operand count
        // always equals the Omni list length; the subquery form may carry no list.
        res.Operands.AddRange(
            (node.InExpressions ?? [])
                .Select(TranslateExpression)
        );

        return res;
    }

    /// <summary>
    /// Reads the same slots ToTsqlInPredicate fills: Left, the negated flag, Operator as the
    /// subquery and Operands as the list.
    /// </summary>
    internal Omni.Ast.InPredicate ToOmniInPredicate(NegatableConditionNode node)
    {
        return new Omni.Ast.InPredicate(node.TextRange)
        {
            Expression = this.ToOmniExpression(node.Left),
            Not = node.IsNegated(),
            InQuery = this.ToOmniSubquery(node.Operator),
            InExpressions = node.Operands.Select(ToOmniExpression).ToArray(),
        };
    }

    /// <summary>
    /// Returns an array because one Omni insert can become several T-SQL inserts. A null node gives
    /// an empty array, and a multi-table insert is split before any other field is looked at.
    /// </summary>
    internal InsertStatement[] ToTsqlInserts(Omni.Ast.Insert node)
    {
        if (node == null)
        {
            return Array.Empty<InsertStatement>();
        }

        var multiTableInsert = node.MultiTableInsert;
        if (multiTableInsert != null)
        {
            return this.SplitMultiTableInsert(node, multiTableInsert);
        }

        // The procedure-call and select conversions are each passed through the Guard helper for a
        // single element of the expected type before being stored.
        var execute = global::Parser.Base.Guard.EnsureSafeSingleElementOfType<ExecuteAsStatement>(ConvertProcedureCall(node.Execute));
        var from = global::Parser.Base.Guard.EnsureSafeSingleElementOfType<SelectStatement>(ToInternalSelect(node.Select));

        // The T-SQL fields differ from their Omni names. Target holds WITH, Select holds OUTPUT,
        // Source holds TOP, Where holds EXECUTE and Top holds the source SELECT. ToOmniInsert
        // reads them back through the same pairs.
        var res = new InsertStatement(node.TextRange)
        {
            Target = ToWithModel(node.With),
            TableName = ToInternalFullName(node.TableName),
            Select = ToBaseOutputClause(node.Output),
            Source = ConvertTop(node.Top),
            OptionClause = ToBaseOptionClause(node.Option),
            Where = execute,
            Top = from
        };

        var values = node.Values?.Items;
        if (values != null)
        {
            // Each VALUES row becomes one entry node, with its expressions in order. For example,
            // VALUES (1, 2), (3, 4) adds two nodes with two entries each.
            foreach (var valueItem in values)
            {
                var clause = new OwnedEntriesNode(valueItem.TextRange);
                foreach (var expression in valueItem.ValueExpressions)
                {
                    clause.Entries.Add(TranslateExpression(expression));
                }

                res.Values.Add(clause);
            }
        }

        var hints = node.Hints;
        if (hints != null && hints.Length > 0)
        {
            // Table hints are stored in the Return item list, which ToOmniInsert reads back as
            // Hints.
            res.Return.Items.AddRange(hints.Select(ToBaseTableHintLimited));
        }

        var columns = node.Columns;
        if (columns != null && columns.Length > 0)
        {
            res.Columns.AddRange(columns.Select(ToInternalFullName));
        }

        return new[] { res };
    }

    /// <summary>
    /// Turns each target of a multi-table insert into a (condition, INTO, VALUES) combo, then
    /// converts every combo to a plain insert over the same subquery. A null subquery or an empty
    /// combo list throws.
    /// </summary>
    private InsertStatement[] SplitMultiTableInsert(Omni.Ast.Insert node, Omni.Ast.MultiTableInsert multiTableInsert)
    {
        var subquery = multiTableInsert.Subquery
                       ?? throw new TranspilationException("MultiTableInser should have a query");

        var combos = new List<(Omni.Ast.Expression condition,
            Omni.Ast.InsertIntoClause intoClause,
            Omni.Ast.ValuesClause valuesClause)>();

        var conditionalClauses = multiTableInsert.ConditionalInsertClause;
        if (conditionalClauses != null)
        {
            // With the FIRST prefix a row must go only to the first matching WHEN, so each later
            // condition is ANDed with the negation of every earlier one. Without it (ALL), each
            // WHEN keeps its own condition.
            var isInsertFirst = conditionalClauses.Prefix == Omni.ConditionalInsertClausePrefixType.First;

            var predecessorsExp = new List<Omni.Ast.Expression>();

            foreach (var whenThenItem in conditionalClauses.WhenThens)
            {
                var clauseCondition = whenThenItem.Condition;

                if (isInsertFirst)
                {
                    // Example: WHEN c1 THEN INTO t1 WHEN c2 THEN INTO t2 under FIRST gives (c1,
                    // t1) and (c2 AND NOT c1, t2). Under ALL it gives (c1, t1) and (c2, t2).
                    foreach (var whenPred in predecessorsExp)
                    {
                        clauseCondition =
                            CombineWithAnd(clauseCondition, NegateExpression(whenPred));
                    }
                }

                // Every INTO target under one WHEN shares that WHEN's combined condition.
                foreach (var item in whenThenItem.Items)
                {
                    combos.Add((clauseCondition, item.InsertInto, item.Values));
                }

                // The raw WHEN condition is recorded, not the combined one, so negations do not
                // nest. Each later branch gets one NOT per earlier condition.
                predecessorsExp.Add(whenThenItem.Condition);
            }

            // ELSE targets get the AND of the negations of all WHEN conditions. For WHEN c1, WHEN
            // c2, ELSE INTO t3 this gives (NOT c1 AND NOT c2, t3). With no WHEN clauses the
            // condition stays null, so the ELSE inserts become unconditional.
            if (conditionalClauses.ElseItems.Length != 0)
            {
                Omni.Ast.Expression finalCondition = null;
                foreach (var @in in predecessorsExp)
                {
                    finalCondition = finalCondition == null
                        ? NegateExpression(@in)
                        : CombineWithAnd(finalCondition, NegateExpression(@in));
                }

                foreach (var elseItems in conditionalClauses.ElseItems)
                {
                    combos.Add((finalCondition, elseItems.InsertInto, elseItems.Values));
                }
            }
        }
        else
        {
            // An unconditional multi-table insert gives each target a null condition, so each one
            // receives every row of the subquery.
            foreach (var multiTableInsertItem in multiTableInsert.Items)
            {
                combos.Add((null, multiTableInsertItem.InsertInto, multiTableInsertItem.Values));
            }
        }

        if (combos.Count == 0)
        {
            throw new TranspilationException("MultiTableInser should have at least one combo statement");
        }

        var re = new List<InsertStatement>(combos.Count);
        foreach (var (condition, intoClause, valuesClause) in combos)
        {
            // Each built insert has no MultiTableInsert, so the recursive call takes the
            // single-insert path and returns one statement. The output order follows the combo
            // order.
            re.AddRange(this.ToTsqlInserts(BuildInsertForItem(node, subquery, condition, intoClause, valuesClause)));
        }

        return re.ToArray();
    }

    /// <summary>
    /// Builds a single-table Omni insert for one combo. It picks among three shapes: a direct
    /// VALUES insert, a filtered SELECT over the subquery, or the plain subquery. A missing table
    /// name throws.
    /// </summary>
    private Omni.Ast.Insert BuildInsertForItem(Omni.Ast.Insert originalInsert, Omni.Ast.Subquery insertQuery,
        Omni.Ast.Expression condition, Omni.Ast.InsertIntoClause insertInto, Omni.Ast.ValuesClause values)
    {
        var name = insertInto.Name ?? throw new TranspilationException("Insert should have a table name");

        // Only the first VALUES row of the target is used; any further rows are ignored.
        var valueExpressions = values?.Items is { Length: >= 1 } valueItems &&
                               valueItems[0] is { } valueItem
            ? valueItem.ValueExpressions
            : null;

        if (valueExpressions is { Length: > 0 })
        {
            // A direct VALUES insert is used only when there is no condition and the subquery is a
            // single query block without FROM or set operators.
            if (condition == null && values != null && IsSimpleQueryBlock(insertQuery))
            {
                return new Omni.Ast.Insert(originalInsert.TextRange)
                {
                    Type = Omni.InsertType.Values,
                    TableName = name,
                    Columns = insertInto.Columns,
                    Values = values,
                };
            }

            // In every other case with values, the value expressions become the select list over
            // the subquery, filtered by the condition when there is one.
            var fromIt = BuildSubquerySelect(insertQuery, valueExpressions, condition);

            return new Omni.Ast.Insert(originalInsert.TextRange)
            {
                Type = Omni.InsertType.Query,
                TableName = name,
                Columns = insertInto.Columns,
                Select = fromIt,
            };
        }

        // Without value expressions there is no select list to filter on, so a conditional target
        // throws here.
        if (condition != null)
        {
            throw new TranspilationException(nameof(Omni.Ast.ValuesItem.ValueExpressions));
        }

        // With no values and no condition, the target receives the subquery's rows unchanged.
        var dummyFrom = new Omni.Ast.Select(TextRange.Empty)
        {
            Subquery = insertQuery,
        };

        return new Omni.Ast.Insert(originalInsert.TextRange)
        {
            Type = Omni.InsertType.Query,
            TableName = name,
            Columns = insertInto.Columns,
            Select = dummyFrom,
        };
    }

    /// <summary>
    /// Builds SELECT selectItems FROM (subquery) derived [WHERE condition]. The value expressions
    /// are placed in the select list as they are, and every node gets an empty text range because
    /// none of it comes from source text.
    /// </summary>
    private static Omni.Ast.Select BuildSubquerySelect(Omni.Ast.Subquery subquery, Omni.Ast.Expression[] selectItems, Omni.Ast.Expression condition)
    {
        var derivedTable = new Omni.Ast.DerivedTable(TextRange.Empty)
        {
            Subquery = subquery,
            Type = Omni.DerivedTableType.Subquery,
            Alias = new Omni.Ast.Alias(TextRange.Empty)
            {
                Identifier = Omni.Ast.Identifier.Build("derived"),
            },
        };
        var tableReferenceHolder = new Omni.Ast.FromClause(TextRange.Empty)
        {
            Items = new[]
            {
                new Omni.Ast.FromClauseItem(TextRange.Empty)
                {
                    Type = Omni.FromClauseItemType.TableReference,
                    TableReference = new Omni.Ast.TableReference(TextRange.Empty)
                    {
                        Type = Omni.TableReferenceType.DerivedTable,
                        DerivedTable = derivedTable
                    }
                }
            }
        };

        // Each value expression becomes a standard select-list item, keeping the number and order
        // of the VALUES list.
        var selectListi = new Omni.Ast.SelectList(TextRange.Empty)
        {
            Items = selectItems.Select(by => new Omni.Ast.SelectListItem(TextRange.Empty)
            {
                Expression = by,
                Type = Omni.Ast.ColumnExpressionType.Standard
            }).ToArray()
        };

        var queryBlock = new Omni.Ast.QueryBlock(TextRange.Empty)
        {
            SelectList = selectListi,
            From = tableReferenceHolder,
            Where = condition != null
                ? new Omni.Ast.WhereClause(TextRange.Empty) { Expression = condition }
                : null
        };

        // An empty JoinedQueries array, not null, marks the new subquery as a lone query block.
        var newsubquery =
            new Omni.Ast.Subquery(TextRange.Empty)
            {
                QueryBlock = queryBlock,
                Type = Omni.SubqueryType.QueryBlock,
                JoinedQueries = Array.Empty<Omni.Ast.JoinedQueryBlock>()
            };
        return new Omni.Ast.Select(TextRange.Empty)
        {
            Subquery = newsubquery,
        };
    }
    /// <summary>
    /// True only for a non-null subquery of query-block type whose block has no FROM clause and
    /// whose joined-query list is null or empty.
    /// </summary>
    private static bool IsSimpleQueryBlock(Omni.Ast.Subquery subquery)
    {
        return subquery is
        {
            Type: Omni.SubqueryType.QueryBlock,
            QueryBlock:
            { From: null },
        } && (subquery.JoinedQueries == null || subquery.JoinedQueries.Length == 0);
    }

    /// <summary>
    /// Reverses ToTsqlInserts for one statement. A VALUES clause is built only when the statement
    /// has rows, so Values stays null for query, execute and default-values inserts.
    /// </summary>
    internal Omni.Ast.Insert ToOmniInsert(InsertStatement node)
    {
        if (node == null)
        {
            return null;
        }
        
        Omni.Ast.ValuesClause values = null;
        if (node.Values.Any)
        {
            var valueItems = node.Values.Select(ToValuesItem).ToArray();
            values = new Omni.Ast.ValuesClause(node.TextRange)
            {
                Items = valueItems
            };
        }



        var res = new Omni.Ast.Insert(node.TextRange)
        {
            With = ToWithClause(node.Target),
            Type = GetInsertType(node),
            TableName = ToOmniFullName(node.TableName),
            Select = ToOmniSelect(node.Top),
            Columns = node.Columns.Select(ToOmniFullName).ToArray(),
            Hints = node.Return is { } hints
                ? hints.Items.Select(this.ToOmniTableHintLimited).ToArray()
                : null,
            Output = this.ToOmniOutputClause(node.Select),
            Top = this.ToOmniTop(node.Source),
            Option = this.ToOmniOptionClause(node.OptionClause),
            Execute = this.ToProcedureCall(node.Where),
            Values = values,
        };

        return res;
    }

    /// <summary>
    /// The checks run in a fixed priority. Value rows win over a source select, which wins over an
    /// execute call. Only when none exist does a set output flag mean DEFAULT VALUES, and with no
    /// flag the method throws.
    /// </summary>
    private Omni.InsertType GetInsertType(InsertStatement node)
    {
        if(node.Values.Any) return Omni.InsertType.Values;
        if(node.Top != null) return Omni.InsertType.Query;
        if(node.Where != null) return Omni.InsertType.Execute;
        if(node.GetHasOutput()) return Omni.InsertType.DefaultValues;
        throw new Exception("Insert type could not be deduced");
    }

    /// <summary>
    /// The literal's text is kept as written, so no numeric parsing, range limit or reformatting
    /// happens in either direction. Null gives null.
    /// </summary>
    internal Omni.Ast.IntegerLiteral ToOmniIntegerLiteral(NumericLiteral node)
    {
        if (node == null)
        {
            return null;
        }

        return new Omni.Ast.IntegerLiteral(node.GetName(), node.TextRange);
    }

    internal NumericLiteral ToTsqlIntegerLiteral(Omni.Ast.IntegerLiteral node)
    {
        if (node == null)
        {
            return null;
        }

        return new NumericLiteral(node.ValueText, node.TextRange);
    }

    /// <summary>
    /// The flag on the pair node records the NOT in IS NOT DISTINCT FROM, and ToOmniIsDistinctFrom
    /// reads it back.
    /// </summary>
    internal FlaggedPairNode2 ToTsqlIsDistinctFrom(Omni.Ast.IsDistinctFromExpression node)
    {
        var res = new FlaggedPairNode2(node.TextRange)
        {
            First = TranslateExpression(node.Expression),
            Second = TranslateExpression(node.DistinctFromExpression),
        };
        res.SetFlagged(node.Not);
        return res;
    }

    internal Omni.Ast.IsDistinctFromExpression ToOmniIsDistinctFrom(FlaggedPairNode2 node)
    {
        return new Omni.Ast.IsDistinctFromExpression(node.TextRange)
        {
            Expression = this.ToOmniExpression(node.First),
            DistinctFromExpression = this.ToOmniExpression(node.Second),
            Not = node.IsFlagged(),
        };
    }

    /// <summary>
    /// Only the tested expression is carried, in both directions.
    /// </summary>
    internal ParenthesizedNode5 ToTsqlIsJson(Omni.Ast.IsJsonFunction node)
    {
        return new ParenthesizedNode5(node.TextRange) { Inner8 = TranslateExpression(node.Expression) };
    }

    internal Omni.Ast.IsJsonFunction ToOmniIsJson(ParenthesizedNode5 node)
    {
        return new Omni.Ast.IsJsonFunction(node.TextRange) { Expression = ToOmniExpression(node.Inner8) };
    }

    /// <summary>
    /// The negated flag tells IS NOT NULL from IS NULL. The operand is the tested expression.
    /// </summary>
    internal NotExpression2 ToTsqlIsNull(Omni.Ast.IsNullExpression node)
    {
        var res = new NotExpression2(node.TextRange)
        {
            Operand = TranslateExpression(node.Expression),
        };
        res.SetNegated(node.Not);
        return res;
    }

    internal Omni.Ast.IsNullExpression ToOmniIsNull(NotExpression2 node)
    {
        return new Omni.Ast.IsNullExpression(node.TextRange)
        {
            Expression = ToOmniExpression(node.Operand),
            Not = node.IsNegated()
        };
    }

    /// <summary>
    /// Maps the four set operators one to one. Any other join type throws
    /// ArgumentOutOfRangeException before anything is built. The right-hand subquery becomes the
    /// clause's Source.
    /// </summary>
    private JoinClause2 ToTsqlJoinedQuery(Omni.Ast.JoinedQueryBlock node)
    {
        global::Parser.TSQL.Base.QueryJoinType queryJoinType;
        switch (node.JoinType)
        {
            case Omni.QueryJoinType.Union:
                queryJoinType = global::Parser.TSQL.Base.QueryJoinType.Union;
                break;
            case Omni.QueryJoinType.Except:
                queryJoinType = global::Parser.TSQL.Base.QueryJoinType.Except;
                break;
            case Omni.QueryJoinType.Intersect:
                queryJoinType = global::Parser.TSQL.Base.QueryJoinType.Intersect;
                break;
            case Omni.QueryJoinType.UnionAll:
                queryJoinType = global::Parser.TSQL.Base.QueryJoinType.UnionAll;
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }

        var res = new JoinClause2(node.TextRange)
        {
            Source = ToTsqlQueryExpression(node.Subquery)
        };
        res.SetJoinType(queryJoinType);
        return res;
    }
}
