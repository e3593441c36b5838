/*
 * Translates SQL syntax trees between the Omni model and the T-SQL parser model, mostly as pairs
 * of ToTsql… and ToOmni… methods that write and read the same T-SQL node fields, so each pair must
 * change together. In the T-SQL direction, query blocks go through ToTsqlQueryExpression: it
 * unwraps nested subqueries, builds the body with ToTsqlSubquery and ToTsqlQuerySpecification,
 * then appends set-operation clauses and row limits. ToTsqlQuerySpecification first rewrites a
 * block that has QUALIFY into an outer select over a derived table, then maps INTO targets onto
 * the select list. The ToOmni… methods mostly build each Omni node in a single initializer.
 * Quantified comparison types and hints going to Omni throw ArgumentOutOfRangeException when a
 * value is not listed, while join types and hints going to T-SQL fall back to Invalid.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;

/// <summary>
/// Omni AST to T-SQL parser AST converter
/// </summary>
internal partial class AstConverter
{
    #region Miscellaneous
    #region PivotClause

    /// <summary>
    /// Converts the T-SQL parser pivot clause to the Omni <see cref="Parser.Omni.Ast.PivotClause"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL parser pivot clause.</param>
    /// <returns>The Omni pivot clause.</returns>
    internal Parser.Omni.Ast.PivotClause ToOmniPivotClause(WithClauseNode tsql)
    {
        // Reads Primary as the function, Name as the pivot column and each of Items as a pivoted
        // column, keeping their order.
        return new Parser.Omni.Ast.PivotClause(tsql.TextRange)
        {
            Function = ToOmniExpression(tsql.Primary),
            PivotColumn = ToOmniFullName(tsql.Name),
            Columns = tsql.Items.Select(ToOmniIdentifier).ToArray()
        };
    }
    #endregion
    #region PivotedTable

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.PivotedTable"/> to the T-SQL parser pivoted table.
    /// </summary>
    /// <param name="omni">The Omni pivoted table.</param>
    /// <returns>The T-SQL parser pivoted table.</returns>
    internal ThreePartNode2 ToTsqlPivotedTable(Parser.Omni.Ast.PivotedTable omni)
    {
        // Source, Target and Condition carry the table reference, the pivot clause and the alias;
        // ToOmniPivotedTable reads the same three fields back, so this pairing must be kept in
        // both methods.
        ThreePartNode2 t = new ThreePartNode2(omni.TextRange);

        t.Source = ConvertTableReference(omni.TableReference);
        t.Target = ToBasePivotClause(omni.Clause);
        t.Condition = ToTsqlIdentifier(omni.Alias);

        return t;
    }

    /// <summary>
    /// Converts the T-SQL parser pivoted table to the Omni <see cref="Parser.Omni.Ast.PivotedTable"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL parser pivoted table.</param>
    /// <returns>The Omni pivoted table.</returns>
    internal Parser.Omni.Ast.PivotedTable ToOmniPivotedTable(ThreePartNode2 tsql)
    {
        // Inverse of ToTsqlPivotedTable: Target is handed to ToOmniPivotClause, so it must hold
        // the pivot clause node written there.
        return new Parser.Omni.Ast.PivotedTable(tsql.TextRange)
        {
            TableReference = ToOmniTableReference(tsql.Source),
            Clause = ToOmniPivotClause(tsql.Target),
            Alias = ToOmniIdentifier(tsql.Condition)
        };
    }
    #endregion
    #region Print

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.Print"/> to an array of T-SQL parser print statements.
    /// </summary>
    /// <remarks>
    /// This outputs an array as it is expecting some amount of mutation to be applied.
    /// </remarks>
    /// <param name="omni">The Omni print.</param>
    /// <returns>An array of T-SQL parser print statement.</returns>
    internal StatementList[] ToTsqlPrint(Parser.Omni.Ast.Print omni)
    {
        StatementList p = new StatementList(omni.TextRange);

        // Each Omni expression is translated and added as one entry of the statement list, in
        // order; a PRINT with expressions a and b yields a list of two translated expressions.
        p.Statements.AddRange(omni.Expressions.Select(e => TranslateExpression(e)));

        // The list is wrapped in a one-element array, so callers always receive exactly one entry
        // from this method.
        return new StatementList[] { p };
    }

    /// <summary>
    /// Converts the T-SQL parser print statement to the Omni <see cref="Parser.Omni.Ast.Print"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL parser print statement.</param>
    /// <returns>The Omni print.</returns>
    internal Parser.Omni.Ast.Print ToOmniPrint(StatementList tsql)
    {
        // Reads every entry of Statements back as an expression, mirroring ToTsqlPrint.
        return new Parser.Omni.Ast.Print(tsql.TextRange)
        {
            Expressions = tsql.Statements.Select(e => ToOmniExpression(e)).ToArray()
        };
    }
    #endregion
    #region ParameterDeclaration

    /// <summary>
    /// Converts the Omni input parameter into a T-SQL parser parameter declaration.
    /// </summary>
    /// <param name="omni">The Omni parameter declaration.</param>
    /// <returns>The T-SQL parser parameter declaration.</returns>
    internal OptionFlagsNode ToTsqlParameter(Parser.Omni.Ast.ParameterDeclaration omni)
    {
        OptionFlagsNode tsql = new OptionFlagsNode(omni.TextRange);
        tsql.Target = ToVariableReference(omni.Name);
        tsql.Source = ToBaseDataType(omni.DataType);
        tsql.Value = TranslateExpression(omni.DefaultExpression);
        // Only the Out direction sets the ignored flag; ToOmniParameter reads that flag back, so
        // any other direction comes back as In.
        tsql.SetIsIgnored(omni.Type == Parser.Omni.ParameterDeclarationType.Out);
        tsql.SetIsClustered(omni.ReadOnly);

        return tsql;
    }

    /// <summary>
    /// Converts the T-SQL parser input parameter into a Omni <see cref="Parser.Omni.Ast.ParameterDeclaration"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL parser parameter declaration.</param>
    /// <returns>The Omni parameter declaration.</returns>
    internal Parser.Omni.Ast.ParameterDeclaration ToOmniParameter(OptionFlagsNode tsql)
    {
        // ReadOnly is read from the node's clustered flag, which ToTsqlParameter writes.
        return new Parser.Omni.Ast.ParameterDeclaration(tsql.TextRange)
        {
            Name = ToOmniIdentifier(tsql.Target),
            DataType = ToOmniDataType(tsql.Source),
            DefaultExpression = ToOmniExpression(tsql.Value),
            Type = tsql.GetIsIgnored()
                ? Parser.Omni.ParameterDeclarationType.Out
                : Parser.Omni.ParameterDeclarationType.In,
            ReadOnly = tsql.GetIsClustered()
        };
    }
    #endregion
    #endregion
    #region QueryBlock

    /// <summary>
    /// Wraps a query block having a QUALIFY filter into an outer select filtering on a computed flag column.
    /// </summary>
    /// <param name="omni">The Omni query block.</param>
    /// <returns>The wrapped query block, or the input when there is nothing to qualify.</returns>
    private static Parser.Omni.Ast.QueryBlock WrapWithOuterSelect(Parser.Omni.Ast.QueryBlock omni)
    {
        // Nothing is rewritten unless the block has a QUALIFY expression and a select list with at
        // least one item; a missing or empty list returns the block unchanged.
        if (omni.Qualify is not { } qualify || omni.SelectList?.Items is not { Length: > 0 } selectListItems)
            return omni;

        var sourceRange = omni.TextRange;
        // Maps each select alias to its expression, ignoring case, so QUALIFY can name an alias in
        // any casing; when two items share an alias, the later item wins.
        var aliasExpressions = new Dictionary<string, Parser.Omni.Ast.Expression>(StringComparer.OrdinalIgnoreCase);

        foreach (var item in selectListItems)
        {
            var existing = item.Alias?.Identifier?.Name;
            // Items without an alias, or with an empty alias name, cannot be referenced by name
            // and are skipped.
            if (string.IsNullOrEmpty(existing))
                continue;

            if (item.Expression is { } exp)
                aliasExpressions[existing] = exp;
        }

        // Example: for SELECT a AS x, ROW_NUMBER() OVER (...) AS rn ... QUALIFY rn = 1, the
        // reference rn is replaced by the ROW_NUMBER expression, giving ROW_NUMBER() OVER (...) =
        // 1. The substitution is needed because a select list cannot refer to its own aliases.
        var qualifySubstituted = SubstituteAliases(qualify, aliasExpressions);

        // Copies the original items and appends one flag column, CASE WHEN <substituted QUALIFY>
        // THEN 1 ELSE 0 END, under a generated alias that the outer WHERE names again.
        var augmentedItems = new List<Parser.Omni.Ast.SelectListItem>(selectListItems)
        {
            new(sourceRange)
            {
                Expression = new Parser.Omni.Ast.SearchedCaseExpression(sourceRange)
                {
                    Expressions = [qualifySubstituted],
                    Results = [LiteralFactory.CreateIntegerOne(sourceRange)],
                    ElseResult = LiteralFactory.CreateIntegerZero(sourceRange)
                },
                Alias = Parser.Omni.Ast.Alias.Generate(Parser.Omni.Ast.Identifier.Build(StringResolver.GetString(-322437497)), null),
                Type = Parser.Omni.Ast.ColumnExpressionType.Standard
            }
        };

        // The outer select re-exposes each original column by name through ResolveAliasExpression,
        // so the flag column does not appear in the final result; the items in the example above
        // become x and rn.
        var innerSelectItems = selectListItems.Select(item => new Parser.Omni.Ast.SelectListItem(item.TextRange)
        {
            Expression = ResolveAliasExpression(item),
            Type = Parser.Omni.Ast.ColumnExpressionType.Standard
        }).ToArray();

        // The inner block keeps DISTINCT, FROM, WHERE, GROUP BY, HAVING and WINDOW but not
        // QUALIFY, so the filter is applied once, by the outer WHERE. TOP moves to the outer
        // block, so it limits rows only after filtering.
        var innerFrom = new Parser.Omni.Ast.FromClause(sourceRange)
        {
            Items = [
                new(sourceRange)
                {
                    Type = Parser.Omni.FromClauseItemType.TableReference,
                    TableReference = new Parser.Omni.Ast.TableReference(sourceRange)
                    {
                        Type = Parser.Omni.TableReferenceType.DerivedTable,
                        DerivedTable = new Parser.Omni.Ast.DerivedTable(sourceRange)
                        {
                            Type = Parser.Omni.DerivedTableType.Subquery,
                            Alias = new Parser.Omni.Ast.Alias(sourceRange)
                            {
                                Identifier = Parser.Omni.Ast.Identifier.Build(StringResolver.GetString(-322437449))
                            },
                            Subquery = new Parser.Omni.Ast.Subquery(sourceRange)
                            {
                                Type = Parser.Omni.SubqueryType.QueryBlock,
                                JoinedQueries = [],
                                QueryBlock = new Parser.Omni.Ast.QueryBlock(sourceRange)
                                {
                                    Distinct = omni.Distinct,
                                    SelectList = new Parser.Omni.Ast.SelectList(sourceRange)
                                    {
                                        Items = augmentedItems.ToArray()
                                    },
                                    From = omni.From,
                                    Where = omni.Where,
                                    GroupBy = omni.GroupBy,
                                    Having = omni.Having,
                                    Window = omni.Window
                                }
                            }
                        }
                    }
                }
            ]
        };

        // Filters on <derived alias>.<flag alias> = 1, using the same two resolved strings as the
        // derived table alias and the flag column, so those three uses must stay identical.
        var outerWhere = new Parser.Omni.Ast.WhereClause(sourceRange)
        {
            Expression = new Parser.Omni.Ast.BinaryExpression(sourceRange)
            {
                LeftExpression = Parser.Omni.Ast.FullName.Build(StringResolver.GetString(-322437449), StringResolver.GetString(-322437497)),
                RightExpression = LiteralFactory.CreateIntegerOne(sourceRange),
                OperatorType = Parser.Omni.OperatorType.Equality
            }
        };

        // The result holds only TOP, the re-exposed select list, INTO, the derived table and the
        // flag filter; this wrapped block is what ToTsqlQuerySpecification converts from here on.
        return new Parser.Omni.Ast.QueryBlock(sourceRange)
        {
            Top = omni.Top,
            SelectList = new Parser.Omni.Ast.SelectList(sourceRange)
            {
                Items = innerSelectItems
            },
            Into = omni.Into,
            From = innerFrom,
            Where = outerWhere
        };
    }

    /// <summary>
    /// Splices the mapped alias expressions into qualified expression tree.
    /// </summary>
    /// <param name="expression">The expression with aliases.</param>
    /// <param name="aliases">The mapped alias, expression.</param>
    /// <returns>Full expression to add to the select list as a mirror.</returns>
    private static Parser.Omni.Ast.Expression SubstituteAliases(Parser.Omni.Ast.Expression expression, Dictionary<string, Parser.Omni.Ast.Expression> aliases)
    {
        // Only an unqualified name that has a non-empty object name and matches a collected alias
        // is replaced, e.g. rn but not t.rn. Binary and parenthesized expressions are rebuilt with
        // substituted children. Every other kind, function calls included, is returned unchanged
        // without looking inside it, so an alias nested under one stays as written. A replacement
        // is the same expression object that the select item holds.
        return expression switch
        {
            Parser.Omni.Ast.FullName { Parent: null, Obj.Name.Length: > 0 } id
                when aliases.TryGetValue(id.Obj.Name, out var replacement)
                => replacement,
            Parser.Omni.Ast.BinaryExpression be => new Parser.Omni.Ast.BinaryExpression(be.TextRange)
            {
                LeftExpression = SubstituteAliases(be.LeftExpression, aliases),
                RightExpression = SubstituteAliases(be.RightExpression, aliases),
                OperatorType = be.OperatorType
            },
            Parser.Omni.Ast.ParenthesizedExpression pe => new Parser.Omni.Ast.ParenthesizedExpression(pe.TextRange)
            {
                Expressions = pe.Expressions.Select(e => SubstituteAliases(e, aliases)).ToArray()
            },
            _ => expression
        };
    }

    /// <summary>
    /// Converts the select list expression expecting to be mapped to a column, or to a FullName.
    /// </summary>
    /// <param name="item">The select list to examine.</param>
    /// <returns>The formatted expression for the select list item. </returns>
    private static Parser.Omni.Ast.Expression ResolveAliasExpression(Parser.Omni.Ast.SelectListItem item)
    {
        // Prefers the alias name, then the object name of a plain column reference: SELECT t.a AS
        // x gives x, and SELECT t.a gives a. Each is rebuilt as an unqualified name, because the
        // outer query sees only the derived table's columns.
        var id = item.Alias?.Identifier?.Name ?? (item.Expression as Parser.Omni.Ast.FullName)?.Obj?.Name;
        // An item with neither, such as an unaliased a + 1, keeps its original expression.
        return id is { } ? Parser.Omni.Ast.FullName.Build(id) : item.Expression;
    }

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.QuantifiedComparisonPredicate"/> to a T-SQL parser comparison over a quantified subquery.
    /// </summary>
    /// <param name="omni">The Omni quantified comparison predicate.</param>
    /// <returns>The T-SQL parser comparison expression.</returns>
    /// <exception cref="ArgumentOutOfRangeException"/>
    internal SqlExpression ToTsqlQuantifiedPredicate(Parser.Omni.Ast.QuantifiedComparisonPredicate omni)
    {
        QuantifiedComparison t = new QuantifiedComparison(omni.TextRange);
        // Only All and Some map across; any other comparison type throws, with a parameter name
        // taken from the string resolver.
        t.SetComparisonType(omni.ComparisonType switch
        {
            Parser.Omni.QuantifiedComparisonType.All => Parser.TSQL.Base.QuantifiedComparisonType.All,
            Parser.Omni.QuantifiedComparisonType.Some => Parser.TSQL.Base.QuantifiedComparisonType.Some,
            _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322437459), omni.ComparisonType, null)
        });
        // A quantified expression that is not a Subquery leaves Subquery null rather than failing.
        t.Subquery = omni.QuantifiedExpression is Parser.Omni.Ast.Subquery subquery
            ? ToTsqlQueryExpression(subquery)
            : null;

        // The quantified node sits on the right of an ordinary binary comparison: x > ALL (SELECT
        // ...) becomes x compared by > against the ALL node.
        BinaryExpression2 u = new BinaryExpression2(omni.TextRange);
        u.Left = TranslateExpression(omni.Expression);
        u.SetOperatorType(ToBaseOperatorType(omni.ComparisonOperator));
        u.Right = t;

        return u;
    }

    /// <summary>
    /// Converts the T-SQL parser quantified comparison to the Omni <see cref="Parser.Omni.Ast.QuantifiedComparisonPredicate"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL parser quantified comparison.</param>
    /// <returns>The Omni quantified comparison predicate.</returns>
    /// <exception cref="ArgumentOutOfRangeException"/>
    internal Parser.Omni.Ast.QuantifiedComparisonPredicate ToOmniQuantifiedPredicate(QuantifiedComparison tsql)
    {
        // Uses the node's own Operand as the left side and assumes equality;
        // BuildQuantifiedPredicate accepts any other operator and left-hand expression.
        return BuildQuantifiedPredicate(tsql.Operand, Parser.Omni.OperatorType.Equality, tsql);
    }

    /// <summary>
    /// Converts the T-SQL parser quantified comparison to the Omni <see cref="Parser.Omni.Ast.QuantifiedComparisonPredicate"/>.
    /// </summary>
    /// <param name="expression">The T-SQL expression.</param>
    /// <param name="type">The comparison operator.</param>
    /// <param name="tsql">The T-SQL parser quantified comparison.</param>
    /// <returns>The Omni quantified comparison predicate.</returns>
    /// <exception cref="ArgumentOutOfRangeException"/>
    internal Parser.Omni.Ast.QuantifiedComparisonPredicate BuildQuantifiedPredicate(SqlExpression expression, Parser.Omni.OperatorType type, QuantifiedComparison tsql)
    {
        Parser.Omni.Ast.QuantifiedComparisonPredicate omni = new Parser.Omni.Ast.QuantifiedComparisonPredicate(tsql.TextRange);
        omni.Expression = ToOmniExpression(expression);
        omni.ComparisonOperator = type;
        // Mirrors the mapping in ToTsqlQuantifiedPredicate and likewise throws for any type other
        // than All or Some.
        omni.ComparisonType = tsql.GetComparisonType() switch
        {
            Parser.TSQL.Base.QuantifiedComparisonType.All => Parser.Omni.QuantifiedComparisonType.All,
            Parser.TSQL.Base.QuantifiedComparisonType.Some => Parser.Omni.QuantifiedComparisonType.Some,
            _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322437418), tsql.GetComparisonType(), null)
        };
        // The subquery goes through ToOmniSubquery, so QuantifiedExpression is always set to a
        // subquery node here.
        omni.QuantifiedExpression = ToOmniSubquery(tsql.Subquery);

        return omni;
    }
    #endregion
    #region Subquery

    /// <summary>
    /// Converts the T-SQL parser query expression into an Omni <see cref="Parser.Omni.Ast.Subquery"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL parser query expression.</param>
    /// <returns>The Omni subquery.</returns>
    internal Parser.Omni.Ast.Subquery ToOmniSubquery(QueryExpression2 tsql)
    {
        // Takes the query held directly by the node, otherwise the one inside Inner4; when both
        // are missing, ToOmniQueryBlock receives null and returns null, so QueryBlock may be null.
        Parser.Omni.Ast.QueryBlock? q = tsql.Query != null
            ? ToOmniQueryBlock(tsql.Query)
            : ToOmniQueryBlock(tsql.Inner4?.Query);

        // Each clause becomes a joined block in the same order, so a chain of set operations such
        // as UNION then EXCEPT keeps its sequence.
        return new Parser.Omni.Ast.Subquery(tsql.TextRange)
        {
            QueryBlock = q,
            JoinedQueries = tsql.Clauses.Select(ToJoinedQueryBlock2).ToArray()
        };
    }

    /// <summary>
    /// Converts the T-SQL parser query join type into the Omni query join type.
    /// </summary>
    /// <param name="tsql">The T-SQL query join type.</param>
    /// <returns>The Omni query join type.</returns>
    private static Parser.Omni.QueryJoinType ToOmniJoinType(Parser.TSQL.Base.QueryJoinType tsql)
    {
        // A one-to-one mapping; any value not listed becomes Invalid instead of throwing.
        return tsql switch
        {
            Parser.TSQL.Base.QueryJoinType.Invalid => Parser.Omni.QueryJoinType.Invalid,
            Parser.TSQL.Base.QueryJoinType.Except => Parser.Omni.QueryJoinType.Except,
            Parser.TSQL.Base.QueryJoinType.Intersect => Parser.Omni.QueryJoinType.Intersect,
            Parser.TSQL.Base.QueryJoinType.None => Parser.Omni.QueryJoinType.None,
            Parser.TSQL.Base.QueryJoinType.Union => Parser.Omni.QueryJoinType.Union,
            Parser.TSQL.Base.QueryJoinType.UnionAll => Parser.Omni.QueryJoinType.UnionAll,
            _ => Parser.Omni.QueryJoinType.Invalid
        };
    }

    /// <summary>
    /// Converts the Omni query join type into the T-SQL parser query join type.
    /// </summary>
    /// <param name="omni">The Omni query join type.</param>
    /// <returns>The T-SQL query join type.</returns>
    private static Parser.TSQL.Base.QueryJoinType ToTsqlJoinType(Parser.Omni.QueryJoinType omni)
    {
        // ExceptAll and IntersectAll map to the plain Except and Intersect values, so converting
        // back with ToOmniJoinType gives Except or Intersect rather than the ALL form. Values not
        // listed become Invalid.
        return omni switch
        {
            Parser.Omni.QueryJoinType.Invalid => Parser.TSQL.Base.QueryJoinType.Invalid,
            Parser.Omni.QueryJoinType.Except => Parser.TSQL.Base.QueryJoinType.Except,
            Parser.Omni.QueryJoinType.ExceptAll => Parser.TSQL.Base.QueryJoinType.Except,
            Parser.Omni.QueryJoinType.Intersect => Parser.TSQL.Base.QueryJoinType.Intersect,
            Parser.Omni.QueryJoinType.IntersectAll => Parser.TSQL.Base.QueryJoinType.Intersect,
            Parser.Omni.QueryJoinType.None => Parser.TSQL.Base.QueryJoinType.None,
            Parser.Omni.QueryJoinType.Union => Parser.TSQL.Base.QueryJoinType.Union,
            Parser.Omni.QueryJoinType.UnionAll => Parser.TSQL.Base.QueryJoinType.UnionAll,
            _ => Parser.TSQL.Base.QueryJoinType.Invalid
        };
    }

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.Subquery"/> into a T-SQL parser query expression, including its joined queries, ordering and row limiting.
    /// </summary>
    /// <param name="omni">The Omni subquery.</param>
    /// <returns>The T-SQL parser query expression.</returns>
    internal QueryExpressionNode? ToTsqlQueryExpression(Parser.Omni.Ast.Subquery? omni)
    {
        // A null subquery yields null.
        if (omni == null)
        {
            return null;
        }

        // ensure not something that requires a query block
        omni = UnwrapSubquery(omni);

        // ORDER BY, joined queries and row limiting are all read from the unwrapped subquery, the
        // one that holds the query block.
        QueryExpressionNode u = new QueryExpressionNode(omni.TextRange);
        // ToTsqlSubquery unwraps again, which changes nothing here, since the node already holds a
        // block or has no inner subquery.
        u.Body = ToTsqlSubquery(omni);
        u.Clause = ToBaseOrderByClause(omni.OrderBy);

        Parser.Omni.Ast.JoinedQueryBlock[]? joins = omni.JoinedQueries;
        // Each set-operation partner is converted recursively, so A UNION B EXCEPT C adds two
        // clauses to the body in order; entries that are null or have no subquery are skipped.
        if (joins != null && joins.Length > 0)
        {
            foreach (Parser.Omni.Ast.JoinedQueryBlock join in joins)
            {
                if (join?.Subquery != null)
                {
                    JoinClause2 clause = new JoinClause2(join.TextRange);
                    clause.SetJoinType(ToTsqlJoinType(join.JoinType));
                    clause.Source = ToTsqlQueryExpression(join.Subquery);
                    u.Body.Clauses.Add(clause);
                }
            }
        }

        // Row limiting runs last because it attaches to the ORDER BY clause set above, and without
        // an ORDER BY it needs the body's query specification.
        ApplyRowLimiting(u, omni.RowLimiting);
        return u;
    }

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.Subquery"/> into a T-SQL parser query expression holding its query specification.
    /// </summary>
    /// <param name="omni">The Omni subquery.</param>
    /// <returns>The T-SQL parser query expression.</returns>
    /// <exception cref="TranspilationNotImplementedException"/>
    internal QueryExpression2 ToTsqlSubquery(Parser.Omni.Ast.Subquery omni)
    {
        // ensure not something that requires a query block
        omni = UnwrapSubquery(omni);

        // A missing block after unwrapping means the chain ended without any query block, which is
        // reported with a TranspilationNotImplementedException.
        if (omni.QueryBlock is null)
        {
            throw new TranspilationNotImplementedException(StringResolver.GetString(-322437427), null);
        }

        QueryExpression2 t = new QueryExpression2(omni.TextRange);
        t.Query = ToTsqlQuerySpecification(omni.QueryBlock);

        return t;
    }

    /// <summary>
    /// Gets the innermost subquery holding a query block.
    /// </summary>
    /// <param name="omni">The subquery.</param>
    /// <returns>The subquery.</returns>
    private static Parser.Omni.Ast.Subquery UnwrapSubquery(Parser.Omni.Ast.Subquery omni)
    {
        // Descends only while the current node has no query block: two nested subqueries around
        // one SELECT reach the inner one. It stops at the first node with a block or with no inner
        // subquery, so it may still return a node without a block.
        while (omni.QueryBlock is null && omni.InnerSubquery is not null)
        {
            omni = omni.InnerSubquery;
        }
        return omni;
    }

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.Subquery"/> into a T-SQL parser subquery expression.
    /// </summary>
    /// <param name="omni">The Omni subquery.</param>
    /// <returns>The subquery expression.</returns>
    /// <exception cref="TranspilationNotImplementedException"/>
    private SqlExpression ToTsqlSubqueryExpression(Parser.Omni.Ast.Subquery omni)
    {
        // A WITH on the unwrapped subquery, the one that holds the block, is rejected with
        // TranspilationNotImplementedException before any conversion.
        if (UnwrapSubquery(omni).With != null)
        {
            throw new TranspilationNotImplementedException(StringResolver.GetString(-322440739), null);
        }

        // The converted query expression is wrapped so it can stand where an expression is
        // expected.
        DelegatingExpression expression = new DelegatingExpression(omni.TextRange);
        expression.Inner6 = ToTsqlQueryExpression(omni);
        return expression;
    }

    /// <summary>
    /// Applies the Omni row limiting clause as an offset/fetch on the ordering, or as a TOP when there is no ordering.
    /// </summary>
    /// <param name="tsql">The T-SQL parser query expression.</param>
    /// <param name="limiting">The Omni row limiting clause.</param>
    private void ApplyRowLimiting(QueryExpressionNode tsql, Parser.Omni.Ast.RowLimitingClause? limiting)
    {
        // Returns unchanged when there is no clause, when the limit is a percentage, or when it
        // has neither count nor offset; && binds tighter than ||, so the last test needs both to
        // be missing.
        if (limiting == null || limiting.Percent || limiting.Count == null && limiting.Offset == null)
        {
            return;
        }

        // With ORDER BY, the limit becomes an offset/fetch pair. Left is the offset, or a numeric
        // literal built from a resolved string when there is none, and Right is the count or null;
        // OFFSET 10 FETCH 5 gives Left 10 and Right 5.
        if (tsql.Clause != null)
        {
            tsql.Clause.From = new OperandPairNode22(tsql.TextRange)
            {
                Left = limiting.Offset == null
                    ? new NumericLiteral(StringResolver.GetString(-322505773), tsql.TextRange)
                    : TranslateExpression(limiting.Offset),
                Right = limiting.Count == null ? null : TranslateExpression(limiting.Count)
            };
            return;
        }

        // Without ORDER BY, only a bare count is applied. It goes into the query specification's
        // FromClause, the same field that ToTsqlQuerySpecification fills from TOP, and replaces
        // any value already there. A count with an offset, or an offset alone, is not applied.
        if (limiting.Count != null && limiting.Offset == null)
        {
            Parser.TSQL.Base.Ast.QuerySpecification? query = tsql.Body.Query;
            if (query != null)
            {
                query.FromClause = new ToggleOptionNode(tsql.TextRange)
                {
                    Condition = TranslateExpression(limiting.Count)
                };
            }
        }
    }
    #endregion
    #region QueryHint

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.QueryHint"/> into a T-SQL parser query hint.
    /// </summary>
    /// <param name="omni">The Omni query hint.</param>
    /// <returns>The T-SQL query hint.</returns>
    internal QueryOptionsNode2? ToTsqlQueryHint(Parser.Omni.Ast.QueryHint? omni)
    {
        // A null hint yields null, so ToTsqlQueryOption can pass an absent hint straight through.
        if (omni == null)
        {
            return null;
        }

        QueryOptionsNode2 tsql = new QueryOptionsNode2(omni.TextRange);
        // The hint types listed here carry over; every other Omni type becomes Invalid.
        tsql.SetHintType(omni.HintType switch
        {
            Parser.Omni.QueryHintType.MaxRecursion => Parser.TSQL.Base.QueryHintType.MaxRecursion,
            Parser.Omni.QueryHintType.Recompile => Parser.TSQL.Base.QueryHintType.Recompile,
            Parser.Omni.QueryHintType.MaxDop => Parser.TSQL.Base.QueryHintType.MaxDop,
            Parser.Omni.QueryHintType.HashGroup => Parser.TSQL.Base.QueryHintType.HashGroup,
            Parser.Omni.QueryHintType.HashJoin => Parser.TSQL.Base.QueryHintType.HashJoin,
            Parser.Omni.QueryHintType.HashUnion => Parser.TSQL.Base.QueryHintType.HashUnion,
            Parser.Omni.QueryHintType.Fast => Parser.TSQL.Base.QueryHintType.Fast,
            Parser.Omni.QueryHintType.MergeJoin => Parser.TSQL.Base.QueryHintType.MergeJoin,
            Parser.Omni.QueryHintType.MergeUnion => Parser.TSQL.Base.QueryHintType.MergeUnion,
            Parser.Omni.QueryHintType.OrderGroup => Parser.TSQL.Base.QueryHintType.OrderGroup,
            Parser.Omni.QueryHintType.LoopJoin => Parser.TSQL.Base.QueryHintType.LoopJoin,
            Parser.Omni.QueryHintType.ForceOrder => Parser.TSQL.Base.QueryHintType.ForceOrder,
            Parser.Omni.QueryHintType.KeepPlan => Parser.TSQL.Base.QueryHintType.KeepPlan,
            Parser.Omni.QueryHintType.Optimize => Parser.TSQL.Base.QueryHintType.Optimize,
            Parser.Omni.QueryHintType.ConcatUnion => Parser.TSQL.Base.QueryHintType.ConcatUnion,
            Parser.Omni.QueryHintType.DisableExternalPushdown => Parser.TSQL.Base.QueryHintType.DisableExternalPushdown,
            Parser.Omni.QueryHintType.DisableOptimizedPlanForcing => Parser.TSQL.Base.QueryHintType.DisableOptimizedPlanForcing,
            Parser.Omni.QueryHintType.DisableScaleoutExecution => Parser.TSQL.Base.QueryHintType.DisableScaleoutExecution,
            Parser.Omni.QueryHintType.ExpandViews => Parser.TSQL.Base.QueryHintType.ExpandViews,
            Parser.Omni.QueryHintType.ForceExternalPushdown => Parser.TSQL.Base.QueryHintType.ForceExternalPushdown,
            Parser.Omni.QueryHintType.ForceScaleoutExecution => Parser.TSQL.Base.QueryHintType.ForceScaleoutExecution,
            Parser.Omni.QueryHintType.IgnoreNonclusteredColumnStoreIndex => Parser.TSQL.Base.QueryHintType.IgnoreNonclusteredColumnStoreIndex,
            Parser.Omni.QueryHintType.KeepFixedPlan => Parser.TSQL.Base.QueryHintType.KeepFixedPlan,
            Parser.Omni.QueryHintType.MaxGrantPercent => Parser.TSQL.Base.QueryHintType.MaxGrantPercent,
            Parser.Omni.QueryHintType.MinGrantPercent => Parser.TSQL.Base.QueryHintType.MinGrantPercent,
            Parser.Omni.QueryHintType.NoPerformanceSpool => Parser.TSQL.Base.QueryHintType.NoPerformanceSpool,
            Parser.Omni.QueryHintType.ParameterizationForced => Parser.TSQL.Base.QueryHintType.ParameterizationForced,
            Parser.Omni.QueryHintType.ParameterizationSimple => Parser.TSQL.Base.QueryHintType.ParameterizationSimple,
            Parser.Omni.QueryHintType.QueryTraceOn => Parser.TSQL.Base.QueryHintType.QueryTraceOn,
            Parser.Omni.QueryHintType.RobustPlan => Parser.TSQL.Base.QueryHintType.RobustPlan,
            Parser.Omni.QueryHintType.TableHint => Parser.TSQL.Base.QueryHintType.TableHint,
            Parser.Omni.QueryHintType.UseHint => Parser.TSQL.Base.QueryHintType.UseHint,
            Parser.Omni.QueryHintType.UsePlan => Parser.TSQL.Base.QueryHintType.UsePlan,
            _ => Parser.TSQL.Base.QueryHintType.Invalid
        });
        // The hint's value is stored in Top, which ToOmniQueryHint reads first.
        tsql.Top = TranslateExpression(omni.Value);
        return tsql;
    }

    /// <summary>
    /// Converts the T-SQL parser query hint into a Omni <see cref="Parser.Omni.Ast.QueryHint"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL query hint.</param>
    /// <returns>The Omni query hint.</returns>
    /// <exception cref="ArgumentOutOfRangeException"/>
    internal Parser.Omni.Ast.QueryHint ToOmniQueryHint(QueryOptionsNode2 tsql)
    {
        Parser.Omni.Ast.QueryHint omni = new Parser.Omni.Ast.QueryHint(tsql.TextRange);
        // This direction lists the same hint types as ToTsqlQueryHint. It throws
        // ArgumentOutOfRangeException for any type it does not list, where the other direction
        // falls back to Invalid.
        omni.HintType = tsql.GetHintType() switch
        {
            Parser.TSQL.Base.QueryHintType.MaxRecursion => Parser.Omni.QueryHintType.MaxRecursion,
            Parser.TSQL.Base.QueryHintType.Recompile => Parser.Omni.QueryHintType.Recompile,
            Parser.TSQL.Base.QueryHintType.MaxDop => Parser.Omni.QueryHintType.MaxDop,
            Parser.TSQL.Base.QueryHintType.HashGroup => Parser.Omni.QueryHintType.HashGroup,
            Parser.TSQL.Base.QueryHintType.HashJoin => Parser.Omni.QueryHintType.HashJoin,
            Parser.TSQL.Base.QueryHintType.HashUnion => Parser.Omni.QueryHintType.HashUnion,
            Parser.TSQL.Base.QueryHintType.Fast => Parser.Omni.QueryHintType.Fast,
            Parser.TSQL.Base.QueryHintType.MergeJoin => Parser.Omni.QueryHintType.MergeJoin,
            Parser.TSQL.Base.QueryHintType.MergeUnion => Parser.Omni.QueryHintType.MergeUnion,
            Parser.TSQL.Base.QueryHintType.OrderGroup => Parser.Omni.QueryHintType.OrderGroup,
            Parser.TSQL.Base.QueryHintType.LoopJoin => Parser.Omni.QueryHintType.LoopJoin,
            Parser.TSQL.Base.QueryHintType.ForceOrder => Parser.Omni.QueryHintType.ForceOrder,
            Parser.TSQL.Base.QueryHintType.KeepPlan => Parser.Omni.QueryHintType.KeepPlan,
            Parser.TSQL.Base.QueryHintType.Optimize => Parser.Omni.QueryHintType.Optimize,
            Parser.TSQL.Base.QueryHintType.ConcatUnion => Parser.Omni.QueryHintType.ConcatUnion,
            Parser.TSQL.Base.QueryHintType.DisableExternalPushdown => Parser.Omni.QueryHintType.DisableExternalPushdown,
            Parser.TSQL.Base.QueryHintType.DisableOptimizedPlanForcing => Parser.Omni.QueryHintType.DisableOptimizedPlanForcing,
            Parser.TSQL.Base.QueryHintType.DisableScaleoutExecution => Parser.Omni.QueryHintType.DisableScaleoutExecution,
            Parser.TSQL.Base.QueryHintType.ExpandViews => Parser.Omni.QueryHintType.ExpandViews,
            Parser.TSQL.Base.QueryHintType.ForceExternalPushdown => Parser.Omni.QueryHintType.ForceExternalPushdown,
            Parser.TSQL.Base.QueryHintType.ForceScaleoutExecution => Parser.Omni.QueryHintType.ForceScaleoutExecution,
            Parser.TSQL.Base.QueryHintType.IgnoreNonclusteredColumnStoreIndex => Parser.Omni.QueryHintType.IgnoreNonclusteredColumnStoreIndex,
            Parser.TSQL.Base.QueryHintType.KeepFixedPlan => Parser.Omni.QueryHintType.KeepFixedPlan,
            Parser.TSQL.Base.QueryHintType.MaxGrantPercent => Parser.Omni.QueryHintType.MaxGrantPercent,
            Parser.TSQL.Base.QueryHintType.MinGrantPercent => Parser.Omni.QueryHintType.MinGrantPercent,
            Parser.TSQL.Base.QueryHintType.NoPerformanceSpool => Parser.Omni.QueryHintType.NoPerformanceSpool,
            Parser.TSQL.Base.QueryHintType.ParameterizationForced => Parser.Omni.QueryHintType.ParameterizationForced,
            Parser.TSQL.Base.QueryHintType.ParameterizationSimple => Parser.Omni.QueryHintType.ParameterizationSimple,
            Parser.TSQL.Base.QueryHintType.QueryTraceOn => Parser.Omni.QueryHintType.QueryTraceOn,
            Parser.TSQL.Base.QueryHintType.RobustPlan => Parser.Omni.QueryHintType.RobustPlan,
            Parser.TSQL.Base.QueryHintType.TableHint => Parser.Omni.QueryHintType.TableHint,
            Parser.TSQL.Base.QueryHintType.UseHint => Parser.Omni.QueryHintType.UseHint,
            Parser.TSQL.Base.QueryHintType.UsePlan => Parser.Omni.QueryHintType.UsePlan,
            _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), tsql.GetHintType(), null)
        };
        // The value comes from Top, or else from the slot the parsers fill (Budget for MAXRECURSION,
        // Rows for MAXDOP, Cost for FAST); ToTsqlQueryHint writes only Top.
        omni.Value = ToOmniExpression(tsql.Top ?? tsql.Budget ?? tsql.Rows ?? tsql.Cost);
        return omni;
    }
    #endregion
    #region QueryOption

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.QueryOption"/> into a T-SQL parser query option.
    /// </summary>
    /// <param name="omni">The Omni query option.</param>
    /// <returns>The T-SQL query option.</returns>
    internal QueryOptionNode ToTsqlQueryOption(Parser.Omni.Ast.QueryOption omni)
    {
        // The label, option type and hint go into FirstChild, the option type and SecondChild;
        // ToOmniQueryOption reads the same fields back.
        QueryOptionNode tsql = new QueryOptionNode(omni.TextRange);
        tsql.FirstChild = ToBaseStringLiteral(omni.LabelName);
        tsql.SetOptionType(ToBaseQueryOptionType(omni.Type));
        tsql.SecondChild = ToTsqlQueryHint(omni.Hint);

        return tsql;
    }

    /// <summary>
    /// Converts the T-SQL parser query option into a Omni <see cref="Parser.Omni.Ast.QueryOption"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL query option.</param>
    /// <returns>The Omni query option.</returns>
    internal Parser.Omni.Ast.QueryOption ToOmniQueryOption(QueryOptionNode tsql)
    {
        return new Parser.Omni.Ast.QueryOption(tsql.TextRange)
        {
            Type = ToOmniQueryOptionType(tsql.GetOptionType()),
            Hint = ToOmniQueryHint(tsql.SecondChild),
            LabelName = ToOmniStringLiteral(tsql.FirstChild)
        };
    }
    #endregion
    #region QuerySpecification

    /// <summary>
    /// Converts the Omni <see cref="Parser.Omni.Ast.QueryBlock"/> into a T-SQL parser <see cref="Parser.TSQL.Base.Ast.QuerySpecification"/>.
    /// </summary>
    /// <param name="omni">The Omni query block.</param>
    /// <returns>The T-SQL query specification.</returns>
    /// <exception cref="TranspilationNotImplementedException"/>
    internal Parser.TSQL.Base.Ast.QuerySpecification ToTsqlQuerySpecification(Parser.Omni.Ast.QueryBlock omni)
    {
        // Order matters here: distinct aggregates are expanded first, so the QUALIFY wrapping sees
        // the expanded block, and ConvertRownumToTop then works on the possibly wrapped block. The
        // aliasRewriteActive field is cleared before the select list is converted.
        omni = ExpandDistinctAggregates(omni);
        omni = WrapWithOuterSelect(omni);
        aliasRewriteActive = false;
        ConvertRownumToTop(omni);

        // sanitize any `INTO` usage
        Parser.Omni.Ast.Expression[] into = omni.Into?.Expressions ?? [];

        // hook selectListExpression into the SELECT clause
        NodeListNode selectListExpression = ToInternalSelectList(omni.SelectList);

        // layer in data from `INTO`
        FullyQualifiedNameNode? select = null;
        // With no INTO targets, nothing changes. When the number of targets equals the number of
        // columns, each column becomes a variable assignment: SELECT a, b INTO @x, @y turns into
        // SELECT @x = a, @y = b. Equal counts are tested first, so one target with one column also
        // takes that path. A single target with several columns is kept whole and cast to a
        // qualified name, which throws InvalidCastException if the translation is of another type.
        if (into.Length > 0)
        {
            if (into.Length == selectListExpression.Nodes.Count)
            {
                for (int i = 0; i < into.Length; i++)
                {
                    SqlExpression into_ = TranslateExpression(into[i]);
                    // Each target must translate to a qualified name, whose object identifier is
                    // used, or to a simple name; anything else throws.
                    SimpleName name = (into_ as FullyQualifiedNameNode)?.ObjectIdentifier ?? (into_ as SimpleName) ?? throw new TranspilationNotImplementedException(StringResolver.GetString(-322440975), null);

                    selectListExpression.Nodes[i].SetColumnKind(Parser.TSQL.Base.ColumnExpressionType.VarOperation);
                    selectListExpression.Nodes[i].Name = name;
                    selectListExpression.Nodes[i].SetOperatorKind(Parser.TSQL.Base.AssignmentOperatorType.Assignment);
                }
            }
            else if (into.Length == 1)
            {
                // SELECT 'ABC' INTO @abc
                select = (FullyQualifiedNameNode)TranslateExpression(into[0]);
            }
            else
            {
                // Any other count mismatch, e.g. two targets for three columns, throws with a
                // message built from both counts.
                throw new TranspilationNotImplementedException($"{StringResolver.GetString(-322441140)}{into.Length}{StringResolver.GetString(-322440305)}{selectListExpression.Nodes.Count}{StringResolver.GetString(-322440231)}", null);
            }
        }

        // return assembled Query Specification
        Parser.TSQL.Base.Ast.QuerySpecification tsql = new Parser.TSQL.Base.Ast.QuerySpecification(omni.TextRange);

        // hook expressions into Omni QueryBlock
        tsql.SetDistinct(omni.Distinct);
        // Each Omni clause goes into a fixed QuerySpecification field, e.g. TOP into FromClause,
        // FROM into GroupByClause and INTO into WhereClause. ToOmniQueryBlock and ApplyRowLimiting
        // read these same fields, so any change here must be mirrored there.
        tsql.FromClause = ConvertTop(omni.Top);
        tsql.GroupByClause = ToInternalFromClause(omni.From);
        tsql.HavingClause = ToWhereClauseNode(omni.Where);
        tsql.OrderByClause = ConvertGroupBy(omni.GroupBy);
        // HAVING is stored as its bare expression; ToOmniQueryBlock rebuilds the clause around it.
        tsql.ComputeClause = TranslateExpression(omni.Having?.Expression);
        tsql.SelectClause = selectListExpression;
        // Holds the single INTO target set above, or null when there were no targets or they were
        // spread over the columns.
        tsql.WhereClause = select;
        tsql.ForClause = ToWindowClauseNode(omni.Window);

        return tsql;
    }

    /// <summary>
    /// Converts the T-SQL parser <see cref="Parser.TSQL.Base.Ast.QuerySpecification"/> into a Omni <see cref="Parser.Omni.Ast.QueryBlock"/>.
    /// </summary>
    /// <param name="tsql">The T-SQL query specification.</param>
    /// <returns>The Omni query block.</returns>
    internal Parser.Omni.Ast.QueryBlock ToOmniQueryBlock(Parser.TSQL.Base.Ast.QuerySpecification? tsql)
    {
        if (tsql is null)
        {
            // A null specification yields null even though the return type is non-nullable, so
            // callers such as ToOmniSubquery can receive a null block.
            return null!;
        }

        Parser.Omni.Ast.HavingClause? omni = null;
        SqlExpression? expr = tsql.ComputeClause;
        // HAVING is rebuilt only when the compute field holds an expression, and its range is
        // taken from that expression.
        if (expr is not null)
        {
            omni = new Parser.Omni.Ast.HavingClause(expr.TextRange)
            {
                Expression = ToOmniExpression(expr)
            };
        }

        // layer in data from `SELECT`
        Parser.Omni.Ast.IntoClause? into = tsql.WhereClause != null
            ? new Parser.Omni.Ast.IntoClause(tsql.WhereClause.TextRange)
            {
                Expressions = [ToOmniExpression(tsql.WhereClause)]
            }
            : null;

        // Reads back each field that ToTsqlQuerySpecification writes. A single INTO target comes
        // back as an INTO clause, while targets spread over the select columns are not rebuilt
        // into an INTO clause here.
        return new Parser.Omni.Ast.QueryBlock(tsql.TextRange)
        {
            Top = ToOmniTop(tsql.FromClause),
            Distinct = tsql.IsDistinct(),
            SelectList = ToOmniSelectList(tsql.SelectClause),
            Into = into,
            From = ToOmniFromClause(tsql.GroupByClause),
            Where = ToOmniWhereClause(tsql.HavingClause),
            GroupBy = ToOmniGroupByClause(tsql.OrderByClause),
            Having = omni,
            Window = ToOmniWindowClause(tsql.ForClause)
        };
    }
    #endregion
}
