/*
 * Rewrites parsed statements in place and returns the statements to run in their place. A SELECT
 * stays one statement, with a ROWNUM limit turned into TOP. A CREATE TABLE expands into the table
 * followed by ALTER TABLE statements and possibly a CREATE INDEX. TransformStatement is the entry
 * for both; TransformSubqueryOldStyleJoin is public and is called on a single subquery. That
 * method first qualifies bare columns through NormalizeOutTableAlias, then turns the collected
 * WHERE comparisons into a left-deep chain of qualified joins that replaces the joined FROM items, and
 * trims the WHERE.
 */
using Meta;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Omni.Ast;

namespace Parser.Omni.Transformations;

public static class Transform
{
    /// <summary>
    /// Dispatches on the statement's runtime type: only SELECT and CREATE TABLE are rewritten, and
    /// any other statement comes back unchanged as a one-element array.
    /// </summary>
    public static Statement[] TransformStatement(Statement statement)
    {
        switch (statement)
        {
            case CreateTable ct:
                return TransformCreateTable(ct);
            case Select select:
                // Mutates the subquery tree in place, so the same Select instance is returned.
                TransformTopSubquery(select.Subquery);
                return [select];
        }
        return [statement];
    }

    /// <summary>
    /// Works bottom-up: nested subqueries are rewritten before their parent, and a query block
    /// changes only when its whole WHERE is one ROWNUM comparison. WHERE ROWNUM &lt;= 10 becomes
    /// TOP 10 with no WHERE, while WHERE ROWNUM &lt;= 10 AND x = 1 is left as it is because its top
    /// node is not that comparison.
    /// </summary>
    private static void TransformTopSubquery(
        Subquery? subquery)
    {
        var qb = subquery?.QueryBlock;
        // A null subquery or one without a query block has nothing to rewrite.
        if (qb == null) return;

        var childSubqueries =
            qb.GetAllChildrenRecursivelyOfType<Subquery>();
        // The ReferenceEquals check skips the subquery itself should the search include it, which
        // would otherwise recurse without end. Deeper descendants are reached again through their
        // parents' calls; a rewritten one then has no WHERE and returns at the check below.
        foreach (var child in childSubqueries)
        {
            if (!ReferenceEquals(child, subquery))
                TransformTopSubquery(child);
        }

        if (qb.Where?.Expression
            is not BinaryExpression be)
        {
            return;
        }

        if (!TryGetRownumLimit(be, out var limitExpr))
        {
            return;
        }

        // The comparison was the whole condition, so dropping the WHERE loses nothing; the new TOP
        // keeps the comparison's text range.
        qb.Where = null;
        qb.Top = new Top(be.TextRange)
        {
            Expression = limitExpr
        };
    }

    /// <summary>
    /// Matches only ROWNUM &lt;= N and its mirror N &gt;= ROWNUM with an integer literal N. Any
    /// other operator, a non-literal bound or another shape returns false with limitExpr left null.
    /// </summary>
    private static bool TryGetRownumLimit(
        BinaryExpression be,
        out Expression? limitExpr)
    {
        limitExpr = null;
        switch (be.OperatorType)
        {
            // ROWNUM <= N
            case OperatorType.LessThanOrEqual
                when be.LeftExpression
                    is RownumExpression
                        && be.RightExpression
                            is IntegerLiteral lit:
                limitExpr = lit;
                return true;
            // N >= ROWNUM
            case OperatorType.GreaterThanOrEqual
                when be.RightExpression
                    is RownumExpression
                        && be.LeftExpression
                            is IntegerLiteral lit:
                limitExpr = lit;
                return true;
        }
        return false;
    }

    /// <summary>
    /// Qualifies bare column operands of old-style join comparisons in place, so the join rewrite
    /// can tell which table each side belongs to. A bare column resolved to a table listed in FROM
    /// is replaced by a FullName built from that FROM item's qualified name and the column name.
    /// </summary>
    private static void NormalizeOutTableAlias(
        WhereClause where,
        FromClause from)
    {
        // Keeps only FROM items whose alias yields a qualified name, which also drops null
        // entries; this is what the null-forgiving uses below rely on.
        var fromItems = from
            .Items
            .Select(a =>
                a.TableReference?.NameAlias)
            .Where(a => a?.GetFullyQualifiedName() != null)
            .ToArray();
        if (fromItems.Length == 0)
            return;
        // Only comparisons carrying the old-style outer-join marker are touched; plain equalities
        // keep their operands.
        var qualifiedExpr = where
          .GetAllChildrenRecursivelyOfType<BinaryExpression>()
          .Where(a => 
            a.OperatorType 
                is OperatorType.OldStyleLeftJoin 
                or OperatorType.OldStyleRightJoin)
          ;
        foreach(var iter in qualifiedExpr)
        {
            // A null result means the operand was not a bare table column or its table is not in
            // FROM, and the operand stays as it was.
            var left = ReplaceEqual(
                iter.LeftExpression,
                fromItems!);
            if (left != null)
                iter.LeftExpression = left;
            var right = ReplaceEqual(
                iter.RightExpression,
                fromItems!);
            if (right != null)
                iter.RightExpression = right;
        }
    }

    /// <summary>
    /// Returns the same subquery instance. It is rewritten in place only when its WHERE holds at
    /// least one old-style comparison with a qualified column; otherwise it is untouched. With
    /// normalizeRightToLeftOuterJoin set, a first join that would come out RIGHT OUTER is emitted
    /// as LEFT OUTER with its operands swapped.
    /// </summary>
    public static Subquery TransformSubqueryOldStyleJoin(
        Subquery subquery,
        bool normalizeRightToLeftOuterJoin = false)
    {
        // Parenthesized subqueries are returned as they are, and their inner query block is not
        // visited here.
        if (subquery.Type 
            == SubqueryType.ParenthesizedSubquery)
        {
            return subquery;
        }

        var e = subquery.QueryBlock;
        var fromClause = e.From;
        var whereClause = e.Where;
        if(fromClause == null
            || whereClause == null)
        {
           return subquery;
        }
        // Must run before the comparisons are collected, because the filters below require
        // qualified columns (HasParent).
        NormalizeOutTableAlias(
            whereClause,
            fromClause);
        // Collects every comparison anywhere in the WHERE that is old-style or tests two
        // qualified columns for equality or inequality, the two that an ON condition takes.
        var newWhere = whereClause
            .GetAllChildrenRecursivelyOfType<BinaryExpression>()
            .Where(a =>
                a.OperatorType == OperatorType.OldStyleLeftJoin
                ||a.OperatorType == OperatorType.OldStyleRightJoin
                || a.OperatorType is OperatorType.Equality or OperatorType.Inequality
                && a.LeftExpression is FullName { HasParent: true }
                && a.RightExpression is FullName { HasParent: true })
            .ToList();
        // Only old-style comparisons decide whether a rewrite happens; plain column equalities
        // alone leave the query unchanged.
        var oldJoin = newWhere
            .Where(a =>
                (a.OperatorType == OperatorType.OldStyleLeftJoin
                || a.OperatorType == OperatorType.OldStyleRightJoin)
                && (a.LeftExpression is FullName { HasParent: true }
                || a.RightExpression is FullName { HasParent: true }))
            .ToArray();
        if (oldJoin.Length == 0)
            return subquery;
        // Old-style comparisons with a non-column side, such as a column against a literal, become
        // equalities grouped by the column's qualifier. Each can then be ANDed into the ON
        // condition of the join that brings that table in. The main loop drops these comparisons
        // itself, because one of their keys is null.
        var normalizeRightJoin = oldJoin
            .Where(a => a
                .LeftExpression
                        is not FullName
                || a
                .RightExpression
                        is not FullName)
            .Select(a => new
            {
                fqn = (a.LeftExpression as FullName)?.FullName2.ShiftedRight()
                    ?? (a.RightExpression as FullName)!.FullName2.ShiftedRight(),
                e = new BinaryExpression(TextRange.Empty)
                {
                    LeftExpression = a.LeftExpression,
                    OperatorType = OperatorType.Equality,
                    RightExpression = a.RightExpression
                }
            })
            .GroupBy(a => a.fqn)
            .ToDictionary(
                a => a.Key, 
                a => a.Select(b => b.e).ToArray());
        // The comparisons that leave the WHERE: the old-style ones, and each other one that the
        // loop puts into an ON condition. CollapseExpression receives them at the end.
        var newWhereSet = newWhere
            .Where(a => a.OperatorType is OperatorType.OldStyleLeftJoin or OperatorType.OldStyleRightJoin)
            .ToHashSet();
        // Names of the tables that the collected columns belong to, used to pick which FROM tables
        // take part.
        var existOld = newWhere
            .SelectMany(a => new[] { a.LeftExpression, a.RightExpression })
            .OfType<FullName>()
            .Select(a => a.Parent?.Name)
            .Distinct()
            .ToArray();
        // Its count bounds the loop below; one entry is dropped on each pass that does not reorder
        // newWhere.
        var whereSources = newWhere
            .Where(a =>
                a.LeftExpression 
                        is FullName leftColName2
                        && leftColName2.HasParent
                || a.RightExpression
                        is FullName rightColName2
                        && rightColName2.HasParent)
            .Select(a => ((Expression left, Expression right))
                (a.LeftExpression,
                 a.RightExpression))
            .ToList();
        // Only plain table names and derived tables are join candidates, so FROM items that are
        // already joined tables are not considered; with no candidates nothing is rewritten.
        var tables = fromClause.Items.Where(a =>
            a?.Type == FromClauseItemType.TableReference
            && a.TableReference
                is { Type:
                    TableReferenceType.DerivedTable
              or TableReferenceType.TableNameAlias})
           .Select(a => a.TableReference!)
           .ToList();
        if (tables.Count == 0)
            return subquery;
        // A table matches a name when its alias equals it fully or by last name part, or when its
        // derived-table alias equals it fully.
        var matchExists = (TableReference table, string? a) =>
        {
            var alias = table.NameAlias?.GetFullyQualifiedName();
            if (alias != null
                && (alias.Is(a) || alias.NameIs(a)))
            {
                return true;
            }

            var aliasDerived = table.DerivedTable?.Alias?.Identifier?.FullName2;
            return aliasDerived != null && aliasDerived.Is(a);
        };
        // Tables whose columns appear in the collected comparisons, kept in FROM order.
        var mainTables = tables.Where(table 
            => existOld.Any(a => matchExists(table, a))).ToList();
        if (mainTables.Count == 0)
            return subquery;
        // The first such table seeds the join tree. Each join replaces first with a JoinedTable
        // whose left side is the tree so far, building a left-deep chain such as ((A join B) join
        // C).
        var first = mainTables[0];
        var fqn1 = first.NameAlias?.GetFullyQualifiedName() 
            ?? first.DerivedTable?.Alias?.Identifier?.FullName2;
        if (fqn1 == null)
        {
            return subquery;
        }
        // Qualified names of the tables already in the tree, used to decide which side of a
        // comparison brings in a new table.
        var allItems = new List<FullyQualifiedName>() { fqn1 };
        var joinedTables = new List<TableReference>() { first };
        // The comparisons are put in an order in which each names a table that the seed or an
        // earlier comparison brings in, so that every join joins the tree.
        var reached = new List<FullyQualifiedName>() { fqn1 };
        for (var i = 0; i < newWhere.Count; i++)
        {
            var next = newWhere.FindIndex(i, a =>
                inTree(a.LeftExpression, reached)
                || inTree(a.RightExpression, reached));
            if (next < 0)
                break;
            var linked = newWhere[next];
            newWhere.RemoveAt(next);
            newWhere.Insert(i, linked);
            reached.AddRange(new[] { linked.LeftExpression, linked.RightExpression }
                .OfType<FullName>()
                .Select(a => a.FullName2.ShiftedRight()));
        }
        while (whereSources.Count > 0)
        {
            // All comparisons between the same pair of tables as the head, in either order, are
            // merged into one ON condition.
            var newWhere2 = newWhere
                    .Where(newWhereFilter).ToList();
            // The head's table qualifiers, taken from the ShiftedRight form of each column name;
            // the reorder search below compares them with a column's Parent name.
            var keys = new
            {
                leftSrc = (newWhere[0].LeftExpression as FullName)?.FullName2.ShiftedRight(),
                rightSrc = (newWhere[0].RightExpression as FullName)?.FullName2.ShiftedRight(),
            };
            var lt = keys.leftSrc == null ? null : mainTable(keys.leftSrc);
            var rt = keys.rightSrc == null ? null : mainTable(keys.rightSrc);
            // A comparison with a non-column side, or one naming a table outside mainTables, adds
            // no join and is dropped.
            if (lt == null || rt == null)
            {
                whereSources.RemoveAt(0);
                newWhere.RemoveAt(0);
                continue;
            }

            // The operator names are mirrored: an OldStyleRightJoin in the group yields a LEFT
            // OUTER join, and an OldStyleLeftJoin yields RIGHT OUTER. Both in one group throw, and
            // neither gives INNER.
            var isOldLeft = newWhere2.Any(a => a.OperatorType 
                == OperatorType.OldStyleRightJoin);
            var isOldRight = newWhere2.Any(a => a.OperatorType 
                == OperatorType.OldStyleLeftJoin);

            TableJoinType joinType;
            if (isOldLeft)
            {
                joinType = isOldRight
                    ? throw new Exception("Mixed old style left join and right join")
                    : TableJoinType.LeftOuter;
            }
            else if (isOldRight)
            {
                joinType = TableJoinType.RightOuter;
            }
            else
            {
                joinType = TableJoinType.Inner;
            }

            // Each comparison of the group is copied, an old-style one as an equality, and the
            // copies are ANDed into the ON condition.
            var specifications = BinaryExpression.AndCollect(newWhere2
                .Select(a => new BinaryExpression(TextRange.Empty)
                {
                    LeftExpression = a.LeftExpression,
                    OperatorType = a.OperatorType is OperatorType.OldStyleLeftJoin or OperatorType.OldStyleRightJoin
                        ? OperatorType.Equality
                        : a.OperatorType,
                    RightExpression = a.RightExpression
                })
                .ToList());
            // Column-against-value filters for either table are appended once and then removed
            // from the map, so a later join of the same table does not repeat them.
            if(keys.leftSrc != null 
               && normalizeRightJoin.TryGetValue(keys.leftSrc, out var ns))
            {
                specifications = BinaryExpression.AndCollect(
                [
                    specifications,
                    ..ns
                ]);
                normalizeRightJoin.Remove(keys.leftSrc);
            }
            if (keys.rightSrc != null
                && normalizeRightJoin.TryGetValue(keys.rightSrc, out var nss))
            {
                specifications = BinaryExpression.AndCollect(
                [
                    specifications,
                    ..nss
                    ]);
                normalizeRightJoin.Remove(keys.rightSrc);
            }

            // When the head's left table is not in the tree yet, the loop looks for a comparison
            // with that table's column on the operator's own side (left for OldStyleLeftJoin,
            // right for OldStyleRightJoin) and a table of the tree on the other. It moves that
            // comparison to the head and restarts the pass without consuming anything.
            if (!allItems.Contains(keys.leftSrc!)
                && !allItems.Any(a => a.NameIs(keys.leftSrc!.Name))
                && isOldLeft)
            {
                var leftWhere = newWhere.FirstOrDefault(a =>
                    a.LeftExpression 
                            is FullName { HasParent: true } 
                            lcol
                    && lcol.Parent!.FullName2.Equals(keys.leftSrc)
                    && a.OperatorType 
                    == OperatorType.OldStyleLeftJoin
                    && inTree(a.RightExpression, allItems)
                    || a.RightExpression 
                            is FullName { HasParent: true } 
                            rcol
                    && rcol.Parent!.FullName2.Equals(keys.leftSrc)
                    && a.OperatorType 
                    == OperatorType.OldStyleRightJoin
                    && inTree(a.LeftExpression, allItems));
                if (leftWhere != null)
                {
                    newWhere.Remove(leftWhere);
                    newWhere
                        .Insert(0, leftWhere);
                    continue;
                }
            }
            else if (!allItems.Contains(keys.rightSrc!)
                && !allItems.Any(a => a.NameIs(keys.rightSrc!.Name))
                && isOldRight)
            {
                var rightWhere = newWhere.FirstOrDefault(a =>
                    a.LeftExpression
                            is FullName { HasParent: true }
                            lcol
                    && lcol.Parent!.FullName2.Equals(keys.rightSrc)
                    && a.OperatorType
                    == OperatorType.OldStyleLeftJoin
                    && inTree(a.RightExpression, allItems)
                    || a.RightExpression
                             is FullName { HasParent: true }
                             rcol
                    && rcol.Parent!.FullName2.Equals(keys.rightSrc)
                    && a.OperatorType
                    == OperatorType.OldStyleRightJoin
                    && inTree(a.LeftExpression, allItems));
                if (rightWhere != null)
                {
                    newWhere.Remove(rightWhere);
                    newWhere
                        .Insert(0, rightWhere);
                    continue;
                }
            }


            // The table to add is the left one when it is not yet in the tree, otherwise the right
            // one. When that one is already in the tree too, no join is built for this group.
            var not1 = !allItems.Contains(keys.leftSrc!) 
                && !allItems.Any(a => a.NameIs(keys.leftSrc!.Name));
            var not = not1
                ? keys.leftSrc!
                : keys.rightSrc!;
            if (not != null
                && !allItems.Contains(not)
                && !allItems.Any(a => a.NameIs(not.Name)))
            {
                allItems.Add(not);
                joinedTables.Add(mainTable(not)!);
                newWhereSet.UnionWith(newWhere2);
                // The new table always goes on the Right of the join. When it came from the
                // comparison's left side, the outer direction is swapped to keep the same table
                // preserved: a LEFT OUTER group whose left table is new becomes RIGHT OUTER.
                var mjn = not1 ? joinType switch
                {
                    TableJoinType.LeftOuter => TableJoinType.RightOuter,
                    TableJoinType.RightOuter => TableJoinType.LeftOuter,
                    _ => joinType
                } : joinType;
                // A RIGHT OUTER JOIN B equals B LEFT OUTER JOIN A; the swap is made only while
                // first is still a single table and not yet a JoinedTable.
                var normalizeOldRightToLeftOuterJoin = 
                    normalizeRightToLeftOuterJoin
                    && mjn == TableJoinType.RightOuter
                    && first.Type 
                        != TableReferenceType.JoinedTable;
                first = new TableReference(TextRange.Empty)
                {
                    Type = TableReferenceType.JoinedTable,
                    JoinedTable = new JoinedTable(TextRange.Empty)
                    {
                        Qualified = new QualifiedJoin(TextRange.Empty)
                        {
                            JoinType = normalizeOldRightToLeftOuterJoin
                                ? TableJoinType.LeftOuter
                                : mjn,
                            Left = normalizeOldRightToLeftOuterJoin
                                ? mainTable(not)! 
                                : first,
                            Right = normalizeOldRightToLeftOuterJoin
                                ? first
                                : mainTable(not)!,
                            Specification = new JoinSpecification(
                                TextRange.Empty)
                            {
                                Condition = specifications,
                                Type = JoinSpecificationType.Condition
                            }
                        },
                        Type = JoinedTableType.QualifiedJoin
                    }
                };
            }
            // Consumes the head; the reorder branches above skip this step so that the comparison
            // they moved is handled next.
            whereSources.RemoveAt(0);
            newWhere
                .RemoveAt(0);
        }

        // The tables the loop joined in are replaced by the single join tree; the other FROM
        // items stay after it.
        fromClause.Items =
        [
            new FromClauseItem(TextRange.Empty)
            {
                TableReference = first,
                Type = FromClauseItemType.TableReference
            },
            .. fromClause.Items.Where(a =>
                a?.TableReference is not { } t
                || !joinedTables.Contains(t))
        ];
        // If the whole WHERE is one old-style comparison, that comparison has moved into an ON
        // clause and the WHERE is removed.
        if (whereClause.Expression
            is BinaryExpression
              {
                  OperatorType: OperatorType.OldStyleLeftJoin
                      or OperatorType.OldStyleRightJoin
              })
        {
            e.Where = null;
        }
        else if (whereClause.Expression
             is BinaryExpression btrim)
        {
            // CollapseExpression receives the WHERE tree and the comparisons that leave it. Its
            // result becomes the new WHERE, and a null result removes it. A WHERE whose
            // top is not a binary expression is left unchanged.
            var eqOnly = BinaryExpression.CollapseExpression(btrim, newWhereSet);
            if (eqOnly is not null)
            {
                e.Where = new WhereClause(TextRange.Empty) { Expression = eqOnly };
            }
            else
            {
                e.Where = null;
            }
        }

        return subquery;

        // A column's table is among the given tables when one of them has its name.
        bool inTree(Expression a, List<FullyQualifiedName> tables)
        {
            return a is FullName { HasParent: true } column && tables.Any(t => t.NameIs(column.Parent!.Name));
        }

        // Reads newWhere[0] at call time, so it always compares against the current head, which
        // changes as the loop removes and reorders entries.
        bool newWhereFilter(BinaryExpression a)
        {
            return GetJoinKeys(newWhere[0]).SetEquals(GetJoinKeys(a));
        }

        // Looks up a main table by last name part only, against its alias or its derived-table
        // alias; returns null when none matches.
        TableReference? mainTable(FullyQualifiedName a)
        {
            var target = a;
            return mainTables.FirstOrDefault(c =>
            {
                var cAlias = c.NameAlias?.GetFullyQualifiedName();
                if (cAlias != null
                    && cAlias.NameIs(target.Name))
                {
                    return true;
                }

                var cDerivedAlias = c.DerivedTable?.Alias?.Identifier?.FullName2;
                return cDerivedAlias != null && cDerivedAlias.NameIs(target.Name);
            });
        }
    }

    /// <summary>
    /// Only a column with no qualifier that was resolved to a table column is translated; any other
    /// operand gives null.
    /// </summary>
    private static Expression? ReplaceEqual(
        Expression e,
        TableNameAlias[] fromItems) => e switch
    {
        FullName { HasParent: false, Info.EndReference.Type: ContextType.TableColumn } fullName =>
            TranslateColumnName(fullName, fromItems),
        _ => null
    };

    /// <summary>
    /// Uses the column's resolved parent to find the FROM item naming that table, by full name or
    /// last part. It builds a FullName from that item's qualified name and the column name, and
    /// reassigns the resolution info so later steps still see what the column refers to.
    /// </summary>
    private static FullName? TranslateColumnName(
        FullName column,
        TableNameAlias[] fromItems)
    {
        if (column.Info?.EndReference?.Parent is not { } parent)
            return null;
        var parentFqn = parent.Name;
        if (parentFqn == null)
            return null;
        var tableName = fromItems
            .FirstOrDefault(a 
                => a.Name?.FullName2 is { } ifqn
                && (ifqn.Equals(parentFqn)
                || ifqn.NameIs(parentFqn.Name)))?.GetFullyQualifiedName();
        if (tableName == null)
            return null;
        var fullName = FullName.Build(
            tableName.Name,
            column.ObjectName);
        if (column.Info is { } info)
            fullName.AssignInfo(info);
        return fullName;
    }

    /// <summary>
    /// Returns the set of both operands' table qualifiers, so a = b and b = a give equal key sets;
    /// a non-column operand adds null to the set.
    /// </summary>
    internal static ISet<FullyQualifiedName> GetJoinKeys(
        BinaryExpression expression)
    {
        return new HashSet<FullyQualifiedName>()
        {
            (expression.LeftExpression as FullName)?.FullName2.ShiftedRight()!,
            (expression.RightExpression as FullName)?.FullName2.ShiftedRight()!,
        };
    }

    /// <summary>
    /// Moves primary key, foreign key and unique constraints out of the CREATE TABLE into one ALTER
    /// TABLE ADD each, in declaration order; other constraint types stay inline. The CREATE TABLE
    /// is returned first, so the ALTER statements, and a covering index last, run against an
    /// existing table.
    /// </summary>
    private static Statement[] TransformCreateTable(
        CreateTable ct)
    {
        var newSt = new List<Statement>();
        var constraints = ct.Items.Where(a => a is
        {
            Type: CreateTableItemType.TableConstraint,
            TableConstraint: not null
        });

        // The last primary key seen, needed for the index of an index-organized table.
        CreateTableItem? pk = null;
        foreach (var constraint in constraints)
        {
            if (constraint is
                {
                    Type: CreateTableItemType.TableConstraint,
                    TableConstraint: not null,
                })
            {
                switch (constraint.TableConstraint.Type)
                {
                    case TableConstraintType.PrimaryKey:
                        var nument = new TableConstraint(constraint.TextRange)
                        {
                            Name = constraint.TableConstraint.Name,
                            KeyColumns = constraint.TableConstraint.KeyColumns,
                            Type = TableConstraintType.PrimaryKey
                        };

                        newSt.Add(CreateAlterTable(ct.Name, nument));
                        pk = constraint;
                        break;

                    case TableConstraintType.ForeignKey:
                        var newent = new TableConstraint(constraint.TextRange)
                        {
                            Name = constraint.TableConstraint.Name,
                            ForeignKey = constraint.TableConstraint.ForeignKey,
                            Type = TableConstraintType.ForeignKey
                        };

                        newSt.Add(CreateAlterTable(ct.Name, newent));
                        break;

                    case TableConstraintType.Unique:
                        var newnueent = new TableConstraint(constraint.TextRange)
                        {
                            Name = constraint.TableConstraint.Name,
                            Type = TableConstraintType.Unique,
                            KeyColumns = constraint.TableConstraint.KeyColumns,
                        };

                        newSt.Add(CreateAlterTable(ct.Name, newnueent));
                        break;
                }
            }
        }
        // Items without a table constraint never match the property pattern, so columns stay; only
        // the three moved constraint kinds are removed.
        ct.Items = 
        [
            .. ct.Items
            .Where(a 
                => a is not 
                   {
                       TableConstraint.Type: TableConstraintType.Unique 
                         or TableConstraintType.PrimaryKey
                         or TableConstraintType.ForeignKey
                   })
        ];
        // The covering index is added only when the table is index-organized and declares a
        // primary key.
        if(ct.PhysicalProperties is { } phProp)
        {
            if (phProp.Items
                .Any(a => a.GetItemType() 
                    == PhysicalPropertiesItemType.OrganizationIndex))
            {
                if (pk != null)
                    newSt.Add(CreateIndex(ct, pk));
            }
        }
        return
        [
            ct,
            .. newSt
        ];
    }

    /// <summary>
    /// Builds an index keyed on the primary key columns that includes every other column, so it
    /// holds the whole row. Example: ORDERS(ID, CUST, TOTAL) with PRIMARY KEY(ID) gives
    /// ORDERS_OLDSTYLE_ on (ID) including (CUST, TOTAL).
    /// </summary>
    private static CreateIndex CreateIndex(
        CreateTable ct,
        CreateTableItem itm)
    {
        var indexName = ct.Name.AsString 
            + "_OLDSTYLE_";
        var name = ct.Name;
        var pkColumns = itm.TableConstraint!.KeyColumns;
        // A column is excluded when any key expression is a name node equal to the column's full
        // name; key expressions that are not plain names exclude nothing.
        var columns = ct.Columns
            .Where(a => !pkColumns.Any(pk
                => pk.Expressions.Any(x
                    => x is INameNode node
                    && node.FullName2.Equals(a.Name.FullName2))));
        return new CreateIndex(TextRange.Empty)
        {
            Name = Identifier
                .Build(indexName)!,
            OnTable = name!,
            OnColumns = pkColumns!,
            IncludeColumns = columns
                .Select(x => x.Name)
                .ToArray()
        };
    }

    /// <summary>
    /// Wraps one constraint in a single-item ALTER TABLE that adds it, reusing the CREATE TABLE's
    /// own name node.
    /// </summary>
    private static AlterTable CreateAlterTable(
        FullName name,
        TableConstraint constraint)
    {
        return new AlterTable(TextRange.Empty)
        {
            TableName = name,
            Items =
            [
                new AlterTableItem(TextRange.Empty)
                {
                    Constraint = constraint,
                    Type = AlterTableItemType.AddTableConstraintDefinition
                }
            ]
        };
    }
}
