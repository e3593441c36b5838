/*
 * Maps T-SQL node models (ListNode, FlaggedPairNode3, ColumnListNode3, TableSourceNode and others)
 * to the Omni AST and back, one method per direction, and builds new Omni windowed aggregates from
 * existing ones. The static helpers reshape a SetFunctionExpression: BuildWindowedFunction and
 * RewriteStatisticalFunction draw on CloneOverClause, BuildConditionalCase and BuildNullSubquery
 * to assemble a new OVER clause, argument and ORDER BY. The instance methods hand each child node
 * to converters such as ToOmniExpression, ToInternalCte and ToOmniTableReference, so an inverse
 * pair like ToWithModel and ToWithClause round-trips the same fields. The XML table builders first
 * check the node's shape, throw TranspilationNotImplementedException on any mismatch, and only
 * then call BuildXmlTable.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Util.Extensions;
using Omni = Parser.Omni;

internal partial class AstConverter
{
    /// <summary>
    /// Returns true when the OVER clause has its own ORDER BY items, analytic-clause ORDER BY
    /// items, or a windowing clause. A null link makes the lifted comparison false, but over itself
    /// must be non-null.
    /// </summary>
    private static bool HasOrderingOrWindow(Omni.Ast.OverClause over)
    {
        return over.OrderBy?.Items?.Length > 0 || over.AnalyticClause?.OrderBy?.Items?.Length > 0 || over.AnalyticClause?.Windowing != null;
    }

    /// <summary>
    /// When the first argument and every partition expression are FullName nodes, the key is the
    /// upper-cased partition names joined by "_", then "_" and the upper-cased argument name. For
    /// example PARTITION BY a, b over x gives "A_B_X", and no partitions gives "_X". Any other
    /// shape falls back to "TAG_GENERATED_KEY_" plus index, such as "TAG_GENERATED_KEY_3".
    /// sfe.Expressions must hold at least one item.
    /// </summary>
    private static string BuildArgumentSignature(Omni.Ast.SetFunctionExpression sfe, int index)
    {
        var overParts = GetPartitionExpressions(sfe.Over) ?? Array.Empty<Omni.Ast.Expression>();

        if (sfe.Expressions[0] is not Omni.Ast.FullName adjustFn || !overParts.All(s => s is Omni.Ast.FullName))
            return string.Concat("TAG_GENERATED_KEY_", index);

        var overCalc = string.Join("_", overParts.Cast<Omni.Ast.FullName>().Select(x => x.FullName2.ToString().ToUpperInvariant()));
        return overCalc + "_" + adjustFn.FullName2.ToString().ToUpperInvariant();
    }

    /// <summary>
    /// Builds COUNT_BIG() with no arguments, partitioned by the source partitions plus the source's
    /// first argument, and ordered by the single subquery from BuildNullSubquery. When
    /// GetPartitionExpressions returns null, only the first argument is partitioned on.
    /// </summary>
    private static Omni.Ast.SetFunctionExpression BuildWindowedFunction(Omni.Ast.SetFunctionExpression sfe, Parser.Base.TextRange textRange)
    {
        var over = GetPartitionExpressions(sfe.Over) ?? Array.Empty<Omni.Ast.Expression>();
        // Each partition expression and the first argument go through ShallowClone instead of
        // being placed directly into the new clause.
        var overArray = over
            .Select(static s => (Omni.Ast.Expression)s.ShallowClone())
            .Append(CloneExpression(sfe.Expressions[0]))
            .ToArray();

        return new Omni.Ast.SetFunctionExpression(textRange)
        {
            Name = Omni.Ast.Identifier.Build("COUNT_BIG"),
            Expressions = Array.Empty<Omni.Ast.Expression>(),
            Over = new Omni.Ast.OverClause(textRange)
            {
                QueryPartition = new Omni.Ast.QueryPartitionClause(textRange)
                {
                    Expressions = overArray
                },
                OrderBy = new Omni.Ast.OrderByClause(textRange)
                {
                    Items = new Omni.Ast.DescendableExpression[]
                    {
                        new Omni.Ast.DescendableExpression(textRange)
                        {
                            // The only ordering item is a subquery that references no column, so
                            // the ORDER BY does not depend on any row value.
                            Expressions = new Omni.Ast.Expression[]
                            {
                                BuildNullSubquery(textRange)
                            }
                        }
                    }
                }
            }
        };
    }

    /// <summary>
    /// The name is compared upper-cased, so count and Count also match. COUNT and COUNT_BIG keep
    /// their name, but the argument becomes CASE WHEN padjust = 1 THEN arg. The OVER clause keeps
    /// only its partitions, so ordering and windowing are dropped. AVG becomes SUM(case) divided
    /// by nullif(COUNT_BIG(case), 0).
    /// </summary>
    private static Omni.Ast.Expression RewriteStatisticalFunction(Omni.Ast.SetFunctionExpression sfe, Omni.Ast.Identifier padjust, Parser.Base.TextRange textRange)
    {
        switch (sfe.Name.Name.ToUpperInvariant())
        {
            case "COUNT":
                return CreateSetFunction("COUNT", BuildConditionalCase(padjust, sfe, textRange), CloneOverClause(sfe.Over, textRange), textRange);

            case "COUNT_BIG":
                return CreateSetFunction("COUNT_BIG", BuildConditionalCase(padjust, sfe, textRange), CloneOverClause(sfe.Over, textRange), textRange);

            case "AVG":
                // The two aggregates each get their own CASE and OVER nodes, built by separate
                // calls, so they share no nodes with each other.
                var countFunc = CreateSetFunction("SUM", BuildConditionalCase(padjust, sfe, textRange), CloneOverClause(sfe.Over, textRange), textRange);
                var countBigFunc = CreateSetFunction("COUNT_BIG", BuildConditionalCase(padjust, sfe, textRange), CloneOverClause(sfe.Over, textRange), textRange);

                var coalesce = Omni.Ast.StandardFunctionExpression.Build("nullif", new Omni.Ast.Expression[] { countBigFunc, Omni.Ast.IntegerLiteral.Build(0) });

                return new Omni.Ast.BinaryExpression(textRange)
                {
                    LeftExpression = countFunc,
                    OperatorType = Omni.OperatorType.Division,
                    RightExpression = coalesce
                };

            default:
                // Unsupported names return the same sfe instance, not a copy, so callers can
                // compare references to tell whether a rewrite took place.
                return sfe;
        }
    }

    /// <summary>
    /// Builds a set function with exactly one argument and the given OVER clause, used as is.
    /// </summary>
    private static Omni.Ast.SetFunctionExpression CreateSetFunction(string name, Omni.Ast.Expression adjustedExpressionNotNull, Omni.Ast.OverClause overPart, Parser.Base.TextRange textRange)
    {
        return new Omni.Ast.SetFunctionExpression(textRange)
        {
            Name = Omni.Ast.Identifier.Build(name),
            Expressions = new Omni.Ast.Expression[] { adjustedExpressionNotNull },
            Over = overPart
        };
    }

    /// <summary>
    /// Builds CASE WHEN adjust = 1 THEN arg, with a clone of sfe's first argument and no else
    /// branch set here. For padjust p and COUNT(x) this gives CASE WHEN p = 1 THEN x, so rows where
    /// p is not 1 yield NULL, which COUNT skips.
    /// </summary>
    private static Omni.Ast.Expression BuildConditionalCase(Omni.Ast.Identifier adjustIdentifier, Omni.Ast.SetFunctionExpression sfe, Parser.Base.TextRange textRange)
    {
        var condition = new Omni.Ast.BinaryExpression(textRange)
        {
            LeftExpression = Omni.Ast.FullName.Build(adjustIdentifier.Name),
            OperatorType = Omni.OperatorType.Equality,
            RightExpression = Omni.Ast.IntegerLiteral.Build(1),
        };

        return new Omni.Ast.SearchedCaseExpression(textRange)
        {
            Expressions = new Omni.Ast.Expression[] { condition },
            Results = new Omni.Ast.Expression[] { CloneExpression(sfe.Expressions[0]) }
        };
    }

    /// <summary>
    /// [INTERNAL DUMMY CONSTRUCT]: This is a dummy construct to occupy the dummy select list item in the subquery
    /// 
    /// The object NULL in SELECT NULL is just a dummy and does NOT mean the actual NULL constant
    /// </summary>
    private static Omni.Ast.Subquery BuildNullSubquery(Parser.Base.TextRange textRange)
    {
        // A plain query block with no joined queries and no FROM, whose select list holds one
        // standard item.
        return new(textRange)
        {
            Type = Parser.Omni.SubqueryType.QueryBlock,
            JoinedQueries = Array.Empty<Omni.Ast.JoinedQueryBlock>(),
            QueryBlock = new Omni.Ast.QueryBlock(textRange)
            {
                SelectList = new Omni.Ast.SelectList(textRange)
                {
                    Items = new Omni.Ast.SelectListItem[]
                    {
                        new Omni.Ast.SelectListItem(textRange)
                        {
                            Expression = new Omni.Ast.NullExpression(textRange),
                            Type = Parser.Omni.Ast.ColumnExpressionType.Standard
                        }
                    }
                }
            }
        };
    }

    /// <summary>
    /// Only the partition expressions carry over, each via ShallowClone. ORDER BY and windowing
    /// from the source are never copied, and a null partition list becomes an empty array rather
    /// than null.
    /// </summary>
    private static Omni.Ast.OverClause CloneOverClause(Omni.Ast.OverClause over, Parser.Base.TextRange textRange)
    {
        return new Omni.Ast.OverClause(textRange)
        {
            QueryPartition = new Omni.Ast.QueryPartitionClause(textRange)
            {
                Expressions = GetPartitionExpressions(over)?
                    .Select(static s => (Omni.Ast.Expression)s.ShallowClone())
                    .ToArray() ?? Array.Empty<Omni.Ast.Expression>(),
            }
        };
    }

    /// <summary>
    /// The cast throws InvalidCastException if ShallowClone returns something that is not an
    /// Expression.
    /// </summary>
    private static Omni.Ast.Expression CloneExpression(Omni.Ast.Expression expression)
    {
        return (Omni.Ast.Expression)expression.ShallowClone();
    }

    /// <summary>
    /// Returns null unless FROM has exactly one item whose reference, after unwrapping parentheses,
    /// is a TableNameAlias. In that case it returns the alias, or the identifier "TAG_MANDATED_ALL"
    /// when the table has none.
    /// </summary>
    private static Omni.Ast.Identifier? GetSingleTableAlias(Omni.Ast.FromClause? fromClause)
    {
        var table = fromClause?.Items is { Length: 1 } items ? items[0]?.TableReference : null;

        if (table is null)
            return null;

        // Unwraps nested parentheses. If a Parenthesized node has no inner reference, the loop
        // stops on it and the type check below returns null.
        while (table.Type == Parser.Omni.TableReferenceType.Parenthesized && table.Parenthesized is not null)
            table = table.Parenthesized;

        if (table.Type != Parser.Omni.TableReferenceType.TableNameAlias)
            return null;

        return table.NameAlias?.Alias ?? Omni.Ast.Identifier.Build("TAG_MANDATED_ALL");
    }

    /// <summary>
    /// A null clause returns null. Head holds the namespace model, which is null when there are no
    /// namespaces, and CTEs are appended in source order. A null or empty Ctes array leaves Items
    /// untouched.
    /// </summary>
    internal ListNode? ToWithModel(Omni.Ast.WithClause withClause)
    {
        if (withClause is null)
            return null;

        var tsc = new ListNode(withClause.TextRange)
        {
            Head = ToXmlNamespacesModel(withClause.Namespaces),
        };

        var ctes = withClause.Ctes;

        if (ctes is { Length: > 0 })
            tsc.Items.AddRange(ctes.Select(ToInternalCte));

        return tsc;
    }

    /// <summary>
    /// Inverse of ToWithModel: Items become Ctes in the same order, and Head becomes Namespaces.
    /// </summary>
    internal Omni.Ast.WithClause? ToWithClause(ListNode? astTriStateCte)
    {
        if (astTriStateCte is null)
            return null;

        return new Omni.Ast.WithClause(astTriStateCte.TextRange)
        {
            Ctes = astTriStateCte.Items.Select(ToOmniCte).ToArray(),
            Namespaces = ToXmlNamespacesClause(astTriStateCte.Head),
        };
    }

    /// <summary>
    /// The negated flag on the pair carries Default. Left is the URI and Right is the prefix,
    /// matching ToXmlNamespaceModel.
    /// </summary>
    internal Omni.Ast.XmlNamespaceDeclarationItem ToXmlNamespaceItem(FlaggedPairNode3 astTriStateXmlNamespaceItem)
    {
        return new Omni.Ast.XmlNamespaceDeclarationItem(astTriStateXmlNamespaceItem.TextRange)
        {
            Uri = ToOmniStringLiteral(astTriStateXmlNamespaceItem.Left),
            Prefix = ToOmniIdentifier(astTriStateXmlNamespaceItem.Right),
            Default = astTriStateXmlNamespaceItem.IsNegated(),
        };
    }

    internal FlaggedPairNode3 ToXmlNamespaceModel(Omni.Ast.XmlNamespaceDeclarationItem xmlNamespaceDeclarationItem)
    {
        var tree = new FlaggedPairNode3(xmlNamespaceDeclarationItem.TextRange)
        {
            Left = ToBaseStringLiteral(xmlNamespaceDeclarationItem.Uri),
            Right = ToTsqlIdentifier(xmlNamespaceDeclarationItem.Prefix)
        };

        // The Default flag is stored through SetNegated, which ToXmlNamespaceItem reads back with
        // IsNegated.
        tree.SetNegated(xmlNamespaceDeclarationItem.Default);
        return tree;
    }

    /// <summary>
    /// A null node returns null. Otherwise there is one declaration item per column, in order.
    /// </summary>
    internal Omni.Ast.XmlNamespaces? ToXmlNamespacesClause(ColumnListNode3? node)
    {
        if (node is null)
            return null;

        return new Omni.Ast.XmlNamespaces(node.TextRange)
        {
            Items = node.Columns.Select(ToXmlNamespaceItem).ToArray()
        };
    }

    /// <summary>
    /// A null clause returns null. A clause with null or empty Items still returns an empty
    /// ColumnListNode3.
    /// </summary>
    internal ColumnListNode3? ToXmlNamespacesModel(Omni.Ast.XmlNamespaces xmlNamespaces)
    {
        if (xmlNamespaces is null)
            return null;

        var node = new ColumnListNode3(xmlNamespaces.TextRange);

        var items = xmlNamespaces.Items;

        if (items is { Length: > 0 })
            node.Columns.AddRange(items.Select(ToXmlNamespaceModel));

        return node;
    }

    /// <summary>
    /// node must convert to a StringLiteral, which becomes the XQuery string; any other result
    /// throws. inputXmlSource is passed BY VALUE, xqueryString names the single XML-typed column,
    /// and xsiNil becomes the table alias.
    /// </summary>
    private Omni.Ast.TableReference BuildXmlTable(SqlExpression node, Omni.Ast.Expression inputXmlSource, SimpleName xqueryString, SimpleName xsiNil, Parser.Base.TextRange textRange)
    {
        if (ToOmniExpression(node) is not Omni.Ast.StringLiteral xpath)
            throw new Parser.Base.TranspilationNotImplementedException("XmlTable XQueryString was null");

        var emptyTypeDeleteMe = new Omni.Ast.XmlTableColumn(xqueryString.TextRange)
        {
            Name = ToOmniIdentifier(xqueryString),
            DataType = new Omni.Ast.DataTypeDefinition(Parser.Base.TextRange.Empty)
            {
                Type = Parser.Base.OmniType.Xml
            },
            Path = new Omni.Ast.StringLiteral("", Parser.Base.TextRange.Empty),
            Type = Parser.Omni.XmlTableColumnType.Standard,
        };

        var xmlTable = new Omni.Ast.XmlTable(textRange)
        {
            XQueryString = xpath,
            Options = new Omni.Ast.XmlTableOptions(textRange)
            {
                PassingClause = new Omni.Ast.XmlPassingClause(inputXmlSource.TextRange)
                {
                    ByValue = true,
                    Items = new[] { new Omni.Ast.AliasedExpression(inputXmlSource.TextRange) { Expression = inputXmlSource } }
                },
                Columns = new[] { emptyTypeDeleteMe }
            }
        };

        return new Omni.Ast.TableReference(textRange)
        {
            Type = Parser.Omni.TableReferenceType.XmlTable,
            XmlTable = xmlTable,
            Alias = ToOmniIdentifier(xsiNil)
        };
    }

    /// <summary>
    /// Accepts only a Secondary function named xmlnodes with exactly one ColumnItems entry and
    /// exactly one ConstraintItems entry. The column item is used as the XQuery string, Primary as
    /// the passed input, the constraint item as the column name, and Tertiary as the alias.
    /// </summary>
    private Omni.Ast.TableReference BuildXmlTableReference(ColumnSetNode node)
    {
        if (node.Secondary is not { } function || !function.Name.EqualsSimple("xmlnodes"))
            throw new Parser.Base.TranspilationNotImplementedException($"Xml Table Function {node.Secondary?.Name}");

        if (node.ColumnItems is not { Count: 1 } args || args[0] is not { } inputXmlSource)
            throw new Parser.Base.TranspilationNotImplementedException($"Xml Table Arguments must be a single XQuery input XmlSource");

        if (node.ConstraintItems is not { Count: 1 } tableExpressions || tableExpressions[0] is not { } xqueryString)
            throw new Parser.Base.TranspilationNotImplementedException($"Xml Table Expressions must be a single XQueryString Node");

        return BuildXmlTable(inputXmlSource, ToOmniIdentifier(node.Primary), xqueryString, node.Tertiary, node.TextRange);
    }

    /// <summary>
    /// Requires exactly one Target option with a non-null Operand and a non-null Second, or it
    /// throws. Operand becomes the XQuery string, Second the column name and First the alias.
    /// </summary>
    private Omni.Ast.TableReference BuildTableFunctionReference(TripleOperandNode node)
    {
        var function = node.Target;

        if (function.Options is not { Count: 1 } args || args[0]?.Operand is not { } inputXmlSource)
            throw new Parser.Base.TranspilationNotImplementedException($"Xml Table Arguments must be a single XQuery input XmlSource");

        if (node.Second is not { } xqueryString)
            throw new Parser.Base.TranspilationNotImplementedException($"Xml Table Expressions must be a single XQueryString Node");

        var xml = ToOmniFullName(function.Name);
        // A null xml also gives a null parent, so the check below covers both and makes
        // xml.Parent2 safe to read afterwards.
        var parent = xml?.Parent;

        if (parent is null)
            throw new Parser.Base.TranspilationNotImplementedException($"Failed to transform XML Table Function correctly.");

        // The name shifts down one level: Parent becomes Obj, Parent2 becomes Parent and Parent3
        // becomes Parent2, so the old Obj part is dropped.
        var fn = new Omni.Ast.FullName(function.Name.TextRange)
        {
            Obj = parent,
            Parent = xml.Parent2,
            Parent2 = xml.Parent3,
        };

        return BuildXmlTable(inputXmlSource, fn, xqueryString, node.First, node.TextRange);
    }

    /// <summary>
    /// A null literal leaves ctx unchanged. Otherwise ctx.expression becomes +(column, interval,
    /// previous expression), and the literal is negated through NegateOperand when ctx.hasValue is
    /// set. For column d, literal 5 and hasValue true, the result is +(d, negated 5, prev).
    /// ctx.hasValue is never changed here.
    /// </summary>
    private static void AppendArgument(string columnName, Omni.Ast.IntegerLiteral? integerLiteral, ref FunctionArgumentState ctx)
    {
        if (integerLiteral is null)
            return;

        var interval = ctx.hasValue ? NegateOperand(integerLiteral, ctx.range) : integerLiteral;

        ctx.expression = Omni.Ast.StandardFunctionExpression.Build("+", new[]
        {
            Omni.Ast.FullName.Build(columnName),
            interval,
            ctx.expression
        });
    }

    private IEnumerable<SequenceOptions> ToSequenceOptions(Omni.Ast.CreateSequenceOptions createSequenceOptions)
    {
        return ToInternalSequenceOptions(createSequenceOptions);
    }

    /// <summary>
    /// Always returns a new node with only Left set. UnwrapExpression reads back that same field.
    /// </summary>
    private FlaggedPairNode4? WrapExpression(Omni.Ast.Expression exprite)
    {
        return new FlaggedPairNode4(exprite.TextRange)
        {
            Left = TranslateExpression(exprite)
        };
    }

    private Omni.Ast.Expression UnwrapExpression(FlaggedPairNode4 steakObject)
    {
        return ToOmniExpression(steakObject.Left);
    }

    private TableSourceNode ToTableReferenceModel(Omni.Ast.FromClauseItem fromClauseItem)
    {
        return ConvertTableReference(fromClauseItem.TableReference);
    }

    /// <summary>
    /// The item type is always TableReference, whatever kind of table source was given.
    /// </summary>
    private Omni.Ast.FromClauseItem ToFromClauseItem(TableSourceNode tableReference)
    {
        return new Omni.Ast.FromClauseItem(tableReference.TextRange)
        {
            Type = Omni.FromClauseItemType.TableReference,
            TableReference = ToOmniTableReference(tableReference)
        };
    }

    /// <summary>
    /// Builds coalesce(TAG_GLOB, First, Second), where TAG_GLOB is a column name. ctx is read but
    /// never changed.
    /// </summary>
    private static Omni.Ast.Expression BuildArgumentCall(ref ExpressionPair ctx)
    {
        return Omni.Ast.StandardFunctionExpression.Build("coalesce", new Omni.Ast.Expression[] { Omni.Ast.FullName.Build("TAG_GLOB"), ctx.First, ctx.Second });
    }

    private Omni.Ast.Expression ToScalarExpression(GroupByItem constant)
    {
        return ToOmniExpression(constant.Expression);
    }

    private Omni.Ast.GroupingSetsClauseItem ToGroupingSetsItem(GroupingSetsList eitmSetsItm)
    {
        return new Omni.Ast.GroupingSetsClauseItem(eitmSetsItm.TextRange)
        {
            GroupingColumns = eitmSetsItm.Items.Select(ToGroupingColumnsItem).ToArray(),
        };
    }

    /// <summary>
    /// Members whose conversion returns null are dropped, so a set can end up with fewer
    /// expressions than its source.
    /// </summary>
    private Omni.Ast.GroupingSetsClauseColumnsItem ToGroupingColumnsItem(GroupingSetItem gscItemColumn)
    {
        return new Omni.Ast.GroupingSetsClauseColumnsItem(gscItemColumn.TextRange)
        {
            Expressions = gscItemColumn.Members.Select(ToOmniExpression).Where(static expr => expr is not null).ToArray()
        };
    }

    /// <summary>
    /// Uses an empty text range, and both operands are placed into the new node as given, not
    /// cloned.
    /// </summary>
    internal static Omni.Ast.Expression CombineWithAnd(Omni.Ast.Expression left, Omni.Ast.Expression right)
    {
        return new Omni.Ast.BinaryExpression(Parser.Base.TextRange.Empty)
        {
            LeftExpression = left,
            OperatorType = Omni.OperatorType.And,
            RightExpression = right
        };
    }

    internal static Omni.Ast.Expression NegateExpression(Omni.Ast.Expression expression)
    {
        return new Omni.Ast.NotExpression(Parser.Base.TextRange.Empty)
        {
            Expression = expression
        };
    }

    /// <summary>
    /// Gives one value expression per entry, in order. Unlike grouping columns, null conversions
    /// are kept here.
    /// </summary>
    private Omni.Ast.ValuesItem ToValuesItem(OwnedEntriesNode node)
    {
        return new Omni.Ast.ValuesItem(node.TextRange)
        {
            ValueExpressions = node.Entries.Select(ToOmniExpression).ToArray()
        };
    }

    /// <summary>
    /// A null bound gives (Invalid, null). CURRENT ROW and UNBOUNDED PRECEDING carry no expression,
    /// while n PRECEDING or n FOLLOWING converts Offset; for example 2 PRECEDING gives
    /// (ExpressionPreceding, 2). UNBOUNDED FOLLOWING is not valid as a start and falls to Invalid.
    /// </summary>
    private (Omni.WindowingClauseFromType FromType, Omni.Ast.Expression? FromExpression) GetWindowFromBound(WindowFrameBound? beginExpr)
    {
        if (beginExpr is null)
            return (Omni.WindowingClauseFromType.Invalid, null);

        Omni.WindowingClauseFromType fromType;
        Omni.Ast.Expression? fromExpression = null;

        switch (beginExpr.GetBoundType())
        {
            case Parser.TSQL.Base.WindowFrameBoundType.CurrentRow:
                fromType = Omni.WindowingClauseFromType.CurrentRow;
                break;

            case Parser.TSQL.Base.WindowFrameBoundType.UnboundedPreceding:
                fromType = Omni.WindowingClauseFromType.UnboundedPreceding;
                break;

            case Parser.TSQL.Base.WindowFrameBoundType.ValueFollowing:
                fromType = Omni.WindowingClauseFromType.ExpressionFollowing;
                fromExpression = ToOmniExpression(beginExpr.Offset);
                break;

            case Parser.TSQL.Base.WindowFrameBoundType.ValuePreceding:
                fromType = Omni.WindowingClauseFromType.ExpressionPreceding;
                fromExpression = ToOmniExpression(beginExpr.Offset);
                break;

            default:
                fromType = Omni.WindowingClauseFromType.Invalid;
                break;
        }

        return (fromType, fromExpression);
    }

    /// <summary>
    /// Mirrors GetWindowFromBound for the end of the frame. UNBOUNDED PRECEDING is not valid as an
    /// end and maps to Invalid.
    /// </summary>
    private (Omni.WindowingClauseToType ToType, Omni.Ast.Expression? ToExpression) GetWindowToBound(WindowFrameBound? endExpr)
    {
        if (endExpr is null)
            return (Omni.WindowingClauseToType.Invalid, null);

        Omni.WindowingClauseToType toType;
        Omni.Ast.Expression? toExpression = null;

        switch (endExpr.GetBoundType())
        {
            case Parser.TSQL.Base.WindowFrameBoundType.CurrentRow:
                toType = Omni.WindowingClauseToType.CurrentRow;
                break;

            case Parser.TSQL.Base.WindowFrameBoundType.UnboundedFollowing:
                toType = Omni.WindowingClauseToType.UnboundedFollowing;
                break;

            case Parser.TSQL.Base.WindowFrameBoundType.ValueFollowing:
                toType = Omni.WindowingClauseToType.ExpressionFollowing;
                toExpression = ToOmniExpression(endExpr.Offset);
                break;

            case Parser.TSQL.Base.WindowFrameBoundType.ValuePreceding:
                toType = Omni.WindowingClauseToType.ExpressionPreceding;
                toExpression = ToOmniExpression(endExpr.Offset);
                break;

            default:
                toType = Omni.WindowingClauseToType.Invalid;
                break;
        }

        return (toType, toExpression);
    }

    /// <summary>
    /// The join type comes from GetJoinType and the source becomes the joined subquery.
    /// </summary>
    private Omni.Ast.JoinedQueryBlock ToJoinedQueryBlock2(JoinClause2 node)
    {
        return new Omni.Ast.JoinedQueryBlock(node.TextRange)
        {
            JoinType = ToOmniJoinType(node.GetJoinType()),
            Subquery = ToOmniSubquery(node.Source)
        };
    }
}
