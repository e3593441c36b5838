/*
 * Maps syntax-tree nodes in both directions between the Omni types and the TSQL base node types.
 * Each ToBase/ToOmni pair copies the text range and converts child nodes through shared helpers
 * such as TranslateExpression, ToOmniExpression and the identifier and literal converters. Over
 * clauses take the longest path. ToOmniOverClause sends partition, order and frame through
 * BuildOverClause and BuildAnalyticClause, and ToBaseOverClause rebuilds the frame through
 * BuildWindowFrame and the bound builders. TranspileStatements wraps ConvertStatement so that,
 * when SourceText has been set beforehand, a statement failing with TranspilationException is
 * replaced by its original text and counted in the shared error count.
 */
using System;
using System.Linq;
using Parser.Base;
using Omni = Parser.Omni;
using TSQL = Parser.TSQL;

internal partial class AstConverter
{
    /// <summary>
    /// The linked server name becomes Source and the query string becomes Destination;
    /// ToOmniOpenQuery reads the same two slots back, so both methods must change together.
    /// </summary>
    internal PairedClauseNode ToBaseOpenQuery(Omni.Ast.OpenQuery openQuery) => new(openQuery.TextRange)
    {
        Source = ToInternalFullName(openQuery.LinkedServerName),
        Destination = ToBaseStringLiteral(openQuery.QueryExpression),
    };

    internal Omni.Ast.OpenQuery ToOmniOpenQuery(PairedClauseNode openQuery) => new(openQuery.TextRange)
    {
        LinkedServerName = ToOmniFullName(openQuery.Source),
        QueryExpression = ToOmniStringLiteral(openQuery.Destination),
    };

    /// <summary>
    /// The five OPENROWSET strings are stored by position: Password in FirstPart, ProviderName in
    /// SecondPart, ProviderString in ThirdPart, UserId in FourthPart and DataSource in FifthPart.
    /// ToOmniOpenRowset relies on this exact order, so reordering either method alone silently
    /// swaps fields.
    /// </summary>
    internal ScriptBlockNode ToBaseOpenRowset(Omni.Ast.OpenRowset openRowset) => new(openRowset.TextRange)
    {
        FirstPart = ToBaseStringLiteral(openRowset.Password),
        SecondPart = ToBaseStringLiteral(openRowset.ProviderName),
        ThirdPart = ToBaseStringLiteral(openRowset.ProviderString),
        FourthPart = ToBaseStringLiteral(openRowset.UserId),
        FifthPart = ToBaseStringLiteral(openRowset.DataSource),
    };

    internal Omni.Ast.OpenRowset ToOmniOpenRowset(ScriptBlockNode openRowset) => new(openRowset.TextRange)
    {
        Password = ToOmniStringLiteral(openRowset.FirstPart),
        ProviderName = ToOmniStringLiteral(openRowset.SecondPart),
        ProviderString = ToOmniStringLiteral(openRowset.ThirdPart),
        UserId = ToOmniStringLiteral(openRowset.FourthPart),
        DataSource = ToOmniStringLiteral(openRowset.FifthPart),
    };

    /// <summary>
    /// The table name goes in Tail and the alias in Options. The IDoc, row pattern and flags
    /// expressions fill the first three parts, and ToOmniOpenXmlClause reads the same slots back.
    /// </summary>
    internal MultiPartNode ToBaseOpenXmlClause(Omni.Ast.OpenXmlClause openXMLClause)
    {
        var result = new MultiPartNode(openXMLClause.TextRange)
        {
            Tail = ToInternalFullName(openXMLClause.TableName),
            Options = ToTsqlIdentifier(openXMLClause.Alias),
            FirstPart = TranslateExpression(openXMLClause.IDoc),
            SecondPart = TranslateExpression(openXMLClause.RowPattern),
            ThirdPart = TranslateExpression(openXMLClause.Flags),
        };
        // Schema declaration items are added one per entry in their original order, so an empty
        // list yields an empty Clauses collection.
        result.Clauses.AddRange(openXMLClause.SchemaDeclarationItems.Select(ToInternalSchemaItem));
        return result;
    }

    internal Omni.Ast.OpenXmlClause ToOmniOpenXmlClause(MultiPartNode openXMLClause) => new(openXMLClause.TextRange)
    {
        TableName = ToOmniFullName(openXMLClause.Tail),
        Alias = ToOmniIdentifier(openXMLClause.Options),
        IDoc = ToOmniExpression(openXMLClause.FirstPart),
        RowPattern = ToOmniExpression(openXMLClause.SecondPart),
        Flags = ToOmniExpression(openXMLClause.ThirdPart),
        SchemaDeclarationItems = openXMLClause.Clauses.Select(ToOmniSchemaItem).ToArray(),
    };

    /// <summary>
    /// The variable name is stored on the Left side and its hint value on the Right side; the
    /// reverse method reads them in the same order.
    /// </summary>
    internal AssignmentNode6 ToBaseOptimizeForItem(Omni.Ast.OptimizeForItem optimizeForItem) => new(optimizeForItem.TextRange)
    {
        Left = ToTsqlIdentifier(optimizeForItem.Variable),
        Right = TranslateExpression(optimizeForItem.Value),
    };

    internal Omni.Ast.OptimizeForItem ToOmniOptimizeForItem(AssignmentNode6 optimizeForItem) => new(optimizeForItem.TextRange)
    {
        Variable = ToOmniIdentifier(optimizeForItem.Left),
        Value = ToOmniExpression(optimizeForItem.Right),
    };

    /// <summary>
    /// A null input gives a null output, so an absent OPTION clause stays absent in both
    /// directions. Each query option is converted separately and kept in order.
    /// </summary>
    internal TSQL.Base.Ast.OptionClause? ToBaseOptionClause(Omni.Ast.OptionClause? optionClause)
    {
        if (optionClause == null) return null;
        var result = new TSQL.Base.Ast.OptionClause(optionClause.TextRange);
        result.Options.AddRange(optionClause.Options.Select(ToTsqlQueryOption));
        return result;
    }

    internal Omni.Ast.OptionClause? ToOmniOptionClause(TSQL.Base.Ast.OptionClause? optionClause)
    {
        if (optionClause == null) return null;
        return new Omni.Ast.OptionClause(optionClause.TextRange)
        {
            Options = optionClause.Options.Select(ToOmniQueryOption).ToArray(),
        };
    }

    /// <summary>
    /// Order items come from Assignments. Offset and fetch come from the From pair, with Left as
    /// OFFSET and Right as FETCH. Each is set only when its slot is non-null, so an ORDER BY
    /// without paging yields null Offset and Fetch.
    /// </summary>
    internal Omni.Ast.OrderByClause? ToOmniOrderByClause(SetClauseNode2? orderByClause)
    {
        if (orderByClause == null) return null;

        return new Omni.Ast.OrderByClause(orderByClause.TextRange)
        {
            Items = orderByClause.Assignments.Select(ToOmniDescendableItem).ToArray(),
            Offset = orderByClause.From?.Left == null ? null : ToOmniExpression(orderByClause.From.Left),
            Fetch = orderByClause.From?.Right == null ? null : ToOmniExpression(orderByClause.From.Right),
        };
    }

    /// <summary>
    /// Assignments holds one entry per order item. The From pair is created only when Offset or
    /// Fetch exists, and its Right stays null without a Fetch. Example: ORDER BY a OFFSET 10 ROWS
    /// gives one assignment and a From pair whose Left holds 10 and whose Right is null.
    /// </summary>
    internal SetClauseNode2? ToBaseOrderByClause(Omni.Ast.OrderByClause? orderByClause)
    {
        if (orderByClause == null) return null;
        var result = new SetClauseNode2(orderByClause.TextRange);
        result.Assignments.AddRange(orderByClause.Items.Select(ToBaseDescendableExpression));
        if (orderByClause.Offset != null || orderByClause.Fetch != null)
            result.From = new OperandPairNode22(orderByClause.TextRange)
            {
                Left = TranslateExpression(orderByClause.Offset),
                Right = orderByClause.Fetch == null ? null : TranslateExpression(orderByClause.Fetch),
            };
        return result;
    }

    /// <summary>
    /// Wraps the single base clause as a one-element expression list. The base item's enabled flag
    /// becomes the descending flag.
    /// </summary>
    internal Omni.Ast.DescendableExpression ToOmniDescendableItem(OptionalClause2 descItem)
    {
        var result = new Omni.Ast.DescendableExpression(descItem.TextRange);
        result.Expressions = [ToOmniExpression(descItem.Clause)];
        result.Descending = descItem.GetEnabled();
        return result;
    }

    /// <summary>
    /// The single expression comes from GetSingleExpression, and Descending is stored as the
    /// enabled flag, mirroring ToOmniDescendableItem.
    /// </summary>
    internal OptionalClause2 ToBaseDescendableExpression(Omni.Ast.DescendableExpression descendableExpression)
    {
        var result = new OptionalClause2(descendableExpression.TextRange);
        result.Clause = TranslateExpression(descendableExpression.GetSingleExpression());
        result.SetEnabled(descendableExpression.Descending);
        return result;
    }

    /// <summary>
    /// Unlike ToOmniOrderByClause, every list item becomes an expression of one descendable entry,
    /// so one flag applies to all of them. Example: a list (x, y) with the flag set yields a single
    /// item with Expressions [x, y] and Descending true.
    /// </summary>
    internal Omni.Ast.OrderByClause? ToOmniOrderByExpressions(FlaggedListNode? orderBySubClause)
    {
        if (orderBySubClause == null) return null;
        return new Omni.Ast.OrderByClause(orderBySubClause.TextRange)
        {
            Items =
            [
                new Omni.Ast.DescendableExpression(orderBySubClause.TextRange)
                {
                    Expressions = [.. orderBySubClause.Items.Select(ToOmniExpression)],
                    Descending = orderBySubClause.GetFlag(),
                },
            ],
        };
    }

    /// <summary>
    /// The constraint name becomes the only expression, and the flagged state marks descending
    /// order.
    /// </summary>
    internal Omni.Ast.DescendableExpression ToOmniSortItem(ConstraintEntry withinGroupOrderByItem)
    {
        var result = new Omni.Ast.DescendableExpression(withinGroupOrderByItem.TextRange);
        result.Expressions = [ToOmniFullName(withinGroupOrderByItem.Constraint)];
        result.Descending = withinGroupOrderByItem.GetFlagged();
        return result;
    }

    /// <summary>
    /// Only an entry with exactly one expression converts, and that expression must be an
    /// Identifier or a FullName. Any other shape, including several expressions, throws
    /// ArgumentException.
    /// </summary>
    public ConstraintEntry ToBaseSortItem(Omni.Ast.DescendableExpression descendableExpression)
    {
        if (descendableExpression is
            {
                Expressions.Length: 1,
            } && descendableExpression.Expressions[0] is Omni.Ast.Identifier identifier)
        {
            var result = new ConstraintEntry(descendableExpression.TextRange);
            // A bare identifier is first converted to a T-SQL identifier and then wrapped by
            // NodeExtensions.ToIdentifier so it fits the Constraint slot.
            result.Constraint = NodeExtensions.ToIdentifier(ToTsqlIdentifier(identifier));
            result.SetFlagged(descendableExpression.Descending);
            return result;
        }
        if (descendableExpression is
            {
                Expressions.Length: 1,
            } && descendableExpression.Expressions[0] is Omni.Ast.FullName fullName)
        {
            var result = new ConstraintEntry(descendableExpression.TextRange);
            result.Constraint = ToInternalFullName(fullName);
            result.SetFlagged(descendableExpression.Descending);
            return result;
        }
        throw new ArgumentException("Invalid descendable expression");
    }

    /// <summary>
    /// The into-table goes in Tail, the into-variable in Lead and the output items in FirstItems,
    /// in order. ToOmniOutputClause reads these same slots back.
    /// </summary>
    internal MultiListNode? ToBaseOutputClause(Omni.Ast.OutputClause? outputClause)
    {
        if (outputClause == null) return null;
        var result = new MultiListNode(outputClause.TextRange);
        result.Tail = ToInternalFullName(outputClause.IntoTable);
        result.Lead = ToTsqlIdentifier(outputClause.IntoVar);
        result.FirstItems.AddRange(outputClause.Items.Select(ToInternalSelectListItem));
        return result;
    }

    internal Omni.Ast.OutputClause? ToOmniOutputClause(MultiListNode? outputClause)
    {
        if (outputClause == null) return null;
        return new Omni.Ast.OutputClause(outputClause.TextRange)
        {
            IntoTable = ToOmniFullName(outputClause.Tail),
            IntoVar = ToOmniIdentifier(outputClause.Lead),
            Items = outputClause.FirstItems.Select(ToOmniSelectListItem).ToArray(),
        };
    }

    /// <summary>
    /// A named window takes precedence: when Target is set, only the window name is carried, and
    /// any partition, order or frame on the node is ignored. Otherwise Source is the partition,
    /// Condition is the order and Alias is the frame.
    /// </summary>
    internal Omni.Ast.OverClause? ToOmniOverClause(FourPartNode? overClause)
    {
        if (overClause == null) return null;
        if (overClause.Target is { } windowName)
            return new Omni.Ast.OverClause(overClause.TextRange)
            {
                Type = Omni.OverClauseType.WindowName,
                WindowName = ToOmniIdentifier(windowName),
            };
        return BuildOverClause(overClause.Source, overClause.Condition, overClause.Alias, overClause.TextRange);
    }

    /// <summary>
    /// When a frame is present, partition, order and frame all go into an AnalyticClause of type
    /// Analytic. Without a frame, the type depends on which parts exist: both give
    /// QueryPartitionOrder, order alone gives Order, partition alone gives QueryPartition, and
    /// neither gives Empty.
    /// </summary>
    private Omni.Ast.OverClause BuildOverClause(ExpressionList2? queryPartition, SetClauseNode2? orderByClause, RowRangeClause? windowFrame, TextRange textRange)
    {
        Omni.Ast.OverClause result;
        var analyticClause = BuildAnalyticClause(windowFrame);
        if (analyticClause != null)
        {
            var omniAnalyticClause = new Omni.Ast.AnalyticClause(textRange)
            {
                OrderBy = ToOmniOrderByClause(orderByClause),
            };

            // The partition is converted to a PartitionByClause first, and its expression array is
            // reused in a QueryPartitionClause that keeps the partition's own text range.
            Omni.Ast.PartitionByClause? partition = ToOmniPartitionByClause(queryPartition);
            omniAnalyticClause.Partition = partition is null ? null : new Omni.Ast.QueryPartitionClause(partition.TextRange)
            {
                Expressions = partition.Expressions,
            };
            // Only Windowing is taken from the clause built by BuildAnalyticClause; that clause
            // serves just to carry it.
            omniAnalyticClause.Windowing = analyticClause.Windowing;

            result = new Omni.Ast.OverClause(textRange)
            {
                Type = Omni.OverClauseType.Analytic,
                AnalyticClause = omniAnalyticClause,
            };
        }
        else
        {
            // Example: OVER (PARTITION BY a) with no ORDER BY and no frame gives type
            // QueryPartition, a null OrderBy and a QueryPartition holding a.
            result = new Omni.Ast.OverClause(textRange)
            {
                Type = orderByClause is not null ? queryPartition is not null ? Omni.OverClauseType.QueryPartitionOrder : Omni.OverClauseType.Order
                    : queryPartition is not null ? Omni.OverClauseType.QueryPartition : Omni.OverClauseType.Empty,
                OrderBy = ToOmniOrderByClause(orderByClause),
            };

            Omni.Ast.PartitionByClause? partition = ToOmniPartitionByClause(queryPartition);
            result.QueryPartition = partition is null ? null : new Omni.Ast.QueryPartitionClause(partition.TextRange)
            {
                Expressions = partition.Expressions,
            };
        }

        return result;
    }

    /// <summary>
    /// Returns null when there is no frame, which sends BuildOverClause down the non-analytic path.
    /// Range and Rows map across, and any other range type becomes Invalid instead of throwing.
    /// </summary>
    private Omni.Ast.AnalyticClause? BuildAnalyticClause(RowRangeClause? rowRange)
    {
        if (rowRange == null) return null;
        var windowingType = rowRange.GetRangeType() switch
        {
            TSQL.Base.RowRangeClauseType.Range => Omni.WindowingClauseType.Range,
            TSQL.Base.RowRangeClauseType.Rows => Omni.WindowingClauseType.Rows,
            _ => Omni.WindowingClauseType.Invalid,
        };
        var windowing = BuildWindowingClause(rowRange.BoundValue, windowingType);

        return new Omni.Ast.AnalyticClause(rowRange.TextRange)
        {
            Windowing = windowing,
        };
    }

    private Omni.Ast.WindowingClause BuildWindowingClause(WindowFrameExtent extent, Omni.WindowingClauseType windowingType)
    {
        // Between frames read both bounds from the End pair, with First as the start bound and
        // Second as the end bound; other frames read one bound from Start.
        if (extent.GetExtentType() == TSQL.Base.WindowFrameExtentType.Between)
        {
            // The null-conditional access lets a Between extent with no End still build, passing
            // null bounds to the helpers.
            var (fromType, fromExpression) = GetWindowFromBound(extent.End?.First);
            var (toType, toExpression) = GetWindowToBound(extent.End?.Second);
            return new Omni.Ast.WindowingClause(extent.TextRange)
            {
                Type = windowingType,
                WindowType = Omni.WindowingClauseWindowType.Between,
                BetweenFromType = fromType,
                BetweenToType = toType,
                ExpressionBetweenFrom = fromExpression,
                ExpressionBetweenTo = toExpression,
            };
        }

        // CurrentRow and Unbounded carry no expression, and only a Value bound converts its Bound
        // expression. A missing Start or an unknown type yields Invalid with no expression.
        var bound = extent.Start;
        (Omni.WindowingClauseWindowType WindowType, Omni.Ast.Expression? Expression) window = bound?.GetWindowFrameType() switch
        {
            TSQL.Base.WindowFramePrecedingType.CurrentRow => (Omni.WindowingClauseWindowType.CurrentRow, null),
            TSQL.Base.WindowFramePrecedingType.Unbounded => (Omni.WindowingClauseWindowType.UnboundedPreceding, null),
            TSQL.Base.WindowFramePrecedingType.Value => (Omni.WindowingClauseWindowType.ExpressionPreceding, ToOmniExpression(bound!.Bound)),
            _ => (Omni.WindowingClauseWindowType.Invalid, null),
        };
        return new Omni.Ast.WindowingClause(extent.TextRange)
        {
            Type = windowingType,
            WindowType = window.WindowType,
            ExpressionPreceeding = window.Expression,
        };
    }

    /// <summary>
    /// Mirror of ToOmniOverClause. Order and partition are taken from the over clause first and
    /// from its analytic clause otherwise, so both shapes that BuildOverClause produces convert
    /// back.
    /// </summary>
    internal FourPartNode? ToBaseOverClause(Omni.Ast.OverClause? overClause)
    {
        if (overClause == null) return null;

        if (overClause.Type == Omni.OverClauseType.WindowName)
        {
            return new FourPartNode(overClause.TextRange)
            {
                Target = ToTsqlIdentifier(overClause.WindowName),
            };
        }

        var analyticClause = overClause.AnalyticClause;
        var orderByClause = overClause.OrderBy ?? analyticClause?.OrderBy;
        var partitionClause = overClause.QueryPartition ?? analyticClause?.Partition;

        var result = new FourPartNode(overClause.TextRange)
        {
            Condition = ToBaseOrderByClause(orderByClause),
        };
        // An empty or missing partition list leaves Source unset, so no PARTITION BY part results.
        if (partitionClause?.Expressions is { Length: > 0 } expressions)
        {
            var partition = new ExpressionList2(partitionClause.TextRange);
            foreach (var expression in expressions)
                partition.Items.Add(TranslateExpression(expression));
            result.Source = partition;
        }

        // The frame is rebuilt only from the analytic clause's Windowing, never from the over
        // clause itself.
        if (analyticClause?.Windowing is { } windowing)
            result.Alias = BuildWindowFrame(windowing);
        return result;
    }

    /// <summary>
    /// Range and Rows map back, and any other type maps to Invalid. The method returns null when
    /// the mapped type equals the enum's default value, which leaves the over clause without a
    /// frame.
    /// </summary>
    private RowRangeClause? BuildWindowFrame(Omni.Ast.WindowingClause windowing)
    {
        var windowingRangeType = windowing.Type switch
        {
            Omni.WindowingClauseType.Range => TSQL.Base.RowRangeClauseType.Range,
            Omni.WindowingClauseType.Rows => TSQL.Base.RowRangeClauseType.Rows,
            _ => TSQL.Base.RowRangeClauseType.Invalid,
        };
        if (windowingRangeType == default) return null;

        var extent = new WindowFrameExtent(windowing.TextRange);

        // Between frames store both bounds in End as a pair, with First as the start bound and
        // Second as the end bound. Every other frame is stored as a single Preceding extent in
        // Start, matching what BuildWindowingClause reads.
        if (windowing.WindowType == Omni.WindowingClauseWindowType.Between)
        {
            extent.SetExtentType(TSQL.Base.WindowFrameExtentType.Between);
            extent.End = new TwoOperandNode(windowing.TextRange)
            {
                First = BuildFromBound(windowing.BetweenFromType, windowing.ExpressionBetweenFrom, windowing.TextRange),
                Second = BuildToBound(windowing.BetweenToType, windowing.ExpressionBetweenTo, windowing.TextRange),
            };
        }
        else
        {
            extent.SetExtentType(TSQL.Base.WindowFrameExtentType.Preceding);
            extent.Start = BuildPrecedingBound(windowing.WindowType, windowing.ExpressionPreceeding, windowing.TextRange);
        }

        var result = new RowRangeClause(windowing.TextRange);
        result.SetRangeType(windowingRangeType);
        result.BoundValue = extent;

        return result;
    }

    /// <summary>
    /// Start-bound types map one to one, and unknown types become Invalid.
    /// </summary>
    private WindowFrameBound BuildFromBound(Omni.WindowingClauseFromType type, Omni.Ast.Expression value, TextRange textRange)
    {
        var result = new WindowFrameBound(textRange);

        result.SetBoundType(type switch
        {
            Omni.WindowingClauseFromType.CurrentRow => TSQL.Base.WindowFrameBoundType.CurrentRow,
            Omni.WindowingClauseFromType.UnboundedPreceding => TSQL.Base.WindowFrameBoundType.UnboundedPreceding,
            Omni.WindowingClauseFromType.ExpressionPreceding => TSQL.Base.WindowFrameBoundType.ValuePreceding,
            Omni.WindowingClauseFromType.ExpressionFollowing => TSQL.Base.WindowFrameBoundType.ValueFollowing,
            _ => TSQL.Base.WindowFrameBoundType.Invalid,
        });
        // The as cast keeps only numeric-literal offsets; any other translated expression leaves
        // Offset null.
        result.Offset = TranslateExpression(value) as NumericLiteral;

        return result;
    }

    /// <summary>
    /// Works like BuildFromBound but for the end bound, whose unbounded case is UnboundedFollowing.
    /// </summary>
    private WindowFrameBound BuildToBound(Omni.WindowingClauseToType type, Omni.Ast.Expression value, TextRange textRange)
    {
        var result = new WindowFrameBound(textRange);

        result.SetBoundType(type switch
        {
            Omni.WindowingClauseToType.CurrentRow => TSQL.Base.WindowFrameBoundType.CurrentRow,
            Omni.WindowingClauseToType.UnboundedFollowing => TSQL.Base.WindowFrameBoundType.UnboundedFollowing,
            Omni.WindowingClauseToType.ExpressionPreceding => TSQL.Base.WindowFrameBoundType.ValuePreceding,
            Omni.WindowingClauseToType.ExpressionFollowing => TSQL.Base.WindowFrameBoundType.ValueFollowing,
            _ => TSQL.Base.WindowFrameBoundType.Invalid,
        });
        result.Offset = TranslateExpression(value) as NumericLiteral;

        return result;
    }

    /// <summary>
    /// Serves non-Between frames. CurrentRow, UnboundedPreceding and ExpressionPreceding map
    /// across; every other type, including Between or ExpressionFollowing, becomes Invalid.
    /// </summary>
    private WindowFrameBoundNode BuildPrecedingBound(Omni.WindowingClauseWindowType type, Omni.Ast.Expression value, TextRange textRange)
    {
        var result = new WindowFrameBoundNode(textRange);

        result.SetWindowFrameType(type switch
        {
            Omni.WindowingClauseWindowType.CurrentRow => TSQL.Base.WindowFramePrecedingType.CurrentRow,
            Omni.WindowingClauseWindowType.UnboundedPreceding => TSQL.Base.WindowFramePrecedingType.Unbounded,
            Omni.WindowingClauseWindowType.ExpressionPreceding => TSQL.Base.WindowFramePrecedingType.Value,
            _ => TSQL.Base.WindowFramePrecedingType.Invalid,
        });
        // As with the other bounds, only a numeric literal survives the cast; any other expression
        // leaves Bound null.
        result.Bound = TranslateExpression(value) as NumericLiteral;

        return result;
    }

    internal DelegatingExpression ToBaseParenthesizedExpression(Omni.Ast.ParenthesizedExpression parenthesizedExpression)
    {
        // The list pattern accepts exactly one non-null expression. Empty lists, lists with
        // several elements or a single null element throw.
        if (parenthesizedExpression.Expressions is not [{ } expression])
            throw new ArgumentException("ParenthesizedExpression may not be empty or contain more than one expression", StringResolver.GetString(-322437140));

        var result = new DelegatingExpression(parenthesizedExpression.TextRange);
        result.Inner6 = TranslateExpression(expression);

        return result;
    }

    internal Omni.Ast.ParenthesizedExpression ToOmniParenthesizedExpression(DelegatingExpression parenthesizedExpression) => new(parenthesizedExpression.TextRange)
    {
        Expressions = [ToOmniExpression(parenthesizedExpression.Inner6)],
    };

    internal WrapperStatement3 ToBaseParenthesizedStatement(Omni.Ast.ParenthesizedStatement parenthesizedStatement)
    {
        // The converted statements pass through Guard.EnsureSingleElementOfType, and its result
        // becomes the wrapper's body.
        var statement = Guard.EnsureSingleElementOfType<TSQL.Base.Ast.Statement>(ConvertStatement(parenthesizedStatement.Statement), null);
        var result = new WrapperStatement3(parenthesizedStatement.TextRange);
        result.Body = statement;
        return result;
    }

    internal Omni.Ast.ParenthesizedStatement ToOmniParenthesizedStatement(WrapperStatement3 parenthesizedStatement) => new(parenthesizedStatement.TextRange)
    {
        Statement = ConvertStatement2(parenthesizedStatement.Body),
    };

    /// <summary>
    /// Head, Middle and Tail hold the expression, the target data type and the culture string, in
    /// that order.
    /// </summary>
    internal Omni.Ast.ParseFunction ToOmniParseFunction(HeadMiddleTailNode parse) => new(parse.TextRange)
    {
        Expression = ToOmniExpression(parse.Head),
        DataType = ToOmniDataType(parse.Middle),
        UsingCulture = ToOmniStringLiteral(parse.Tail),
    };

    /// <summary>
    /// Holds the full input text. TranspileStatements slices failing statements out of it by text
    /// range, and when it is null, conversion errors propagate instead.
    /// </summary>
    internal string? SourceText
    {
        get => label;
        set => label = value;
    }

    internal int GetErrorCount() => errorCount;
    private void SetErrorCount(int value) => errorCount = value;

    /// <summary>
    /// Read and then write through the accessors, one call per statement replaced by its source
    /// text.
    /// </summary>
    internal void IncrementErrorCount()
    {
        var currentValue = GetErrorCount();
        SetErrorCount(currentValue + 1);
    }

    /// <summary>
    /// Without SourceText, exceptions propagate unchanged. With it, a TranspilationException is
    /// caught only when the statement's range yields a snippet; otherwise that exception propagates
    /// too, and other exception types are never caught here.
    /// </summary>
    internal TSQL.Base.Ast.Statement[] TranspileStatements(Omni.Ast.Statement statement)
    {
        var input = SourceText;
        if (input == null)
        {
            return ConvertStatement(statement);
        }

        try
        {
            return ConvertStatement(statement);
        }
        catch (TranspilationException exception) when (GetSourceSnippet(input, statement.TextRange) is { } originalStatement)
        {
            IncrementErrorCount();
            // The failing statement becomes a single node carrying its trimmed source text and the
            // error message, so it keeps its place in the output.
            return [new NamePairNode(statement.TextRange, originalStatement, exception.Message)];
        }
    }

    /// <summary>
    /// Returns null for a negative offset, an empty or reversed range, or an end past the input.
    /// Example: for "SELECT 1; bad", offset 10 and end offset 13 give "bad", while an end offset of
    /// 14 gives null.
    /// </summary>
    private static string? GetSourceSnippet(string input, TextRange range)
    {
        if (range.Offset < 0 || range.EndOffset <= range.Offset || range.EndOffset > input.Length)
        {
            return null;
        }

        return input[range.Offset..range.EndOffset].Trim();
    }

    internal ExpressionList2 ToBasePartitionByClause(Omni.Ast.PartitionByClause partitionByClause)
    {
        var result = new ExpressionList2(partitionByClause.TextRange);
        // Each partition expression is translated in order.
        result.Items.AddRange(partitionByClause.Expressions.Select(TranslateExpression));
        return result;
    }

    /// <summary>
    /// A null input gives null, so a missing partition stays missing when converting to Omni.
    /// </summary>
    internal Omni.Ast.PartitionByClause? ToOmniPartitionByClause(ExpressionList2? partitionByClause)
    {
        if (partitionByClause == null) return null;
        return new Omni.Ast.PartitionByClause(partitionByClause.TextRange)
        {
            Expressions = partitionByClause.Items.Select(ToOmniExpression).ToArray(),
        };
    }

    internal Omni.Ast.PartitionFunction ToOmniPartitionFunction(SubqueryStatement partitionFunction) => new(partitionFunction.TextRange)
    {
        Function = ToOmniStandardFunction(partitionFunction.Subquery),
    };

    /// <summary>
    /// Throws TranspilationException when the value converts to null or the type is neither CONT
    /// nor DISC. The result is an aggregate-or-analytic set function with an empty OVER clause, and
    /// WITHIN GROUP is added only when Order is set.
    /// </summary>
    internal Omni.Ast.SetFunctionExpression ToOmniPercentileFunction(PercentileFunction percentileFunction)
    {
        var expression = ToOmniExpression(percentileFunction.Value) ?? throw new TranspilationException("Percentile function must have an expression");
        var function = percentileFunction.GetPercentileType() switch
        {
            TSQL.Base.PercentileFunctionType.PercentileCont => "PERCENTILE_CONT",
            TSQL.Base.PercentileFunctionType.PercentileDisc => "PERCENTILE_DISC",
            _ => throw new TranspilationException("Invalid percentile function type"),
        };

        var result = new Omni.Ast.SetFunctionExpression(percentileFunction.TextRange)
        {
            Name = Omni.Ast.Identifier.Build(function),
            Type = Omni.SetFunctionExpressionType.AggregateOrAnalytic,
            Expressions = [expression],
            Over = new Omni.Ast.OverClause(TextRange.Empty),
        };

        result.WithinGroup = percentileFunction.Order is { } withinGroupOrderBy ? new Omni.Ast.WithinGroupClause(TextRange.Empty)
        {
            OrderBy = new Omni.Ast.OrderByClause(TextRange.Empty)
            {
                Items =
                [
                    new Omni.Ast.DescendableExpression(withinGroupOrderBy.TextRange)
                    {
                        // The within-group item must convert to a full name; a null result throws
                        // instead of yielding an empty order.
                        Expressions = [ToOmniFullName(withinGroupOrderBy.Constraint) ?? throw new TranspilationException("Percentile function within group order by must have an expression")],
                        Descending = withinGroupOrderBy.GetFlagged(),
                    },
                ],
            },
        } : null;

        return result;
    }

    /// <summary>
    /// PERCENT_RANK takes no arguments, so only its name, type and over clause are set.
    /// </summary>
    internal Omni.Ast.SetFunctionExpression ToOmniPercentRankFunction(ParenthesizedNode2 percentRankFunction) => new(percentRankFunction.TextRange)
    {
        Name = Omni.Ast.Identifier.Build("PERCENT_RANK"),
        Over = ToOmniOverClause(percentRankFunction.Inner3),
        Type = Omni.SetFunctionExpressionType.AggregateOrAnalytic,
    };

    /// <summary>
    /// Only the over clause is carried back; the function's name and type are implied by the node
    /// kind.
    /// </summary>
    internal ParenthesizedNode2 ToBasePercentRankFunction(Omni.Ast.PercentRankFunction percentRankFunction)
    {
        var result = new ParenthesizedNode2(percentRankFunction.TextRange);
        result.Inner3 = ToBaseOverClause(percentRankFunction.Over);
        return result;
    }

    /// <summary>
    /// The permission type is converted, and the column list is stored in Grantees in order.
    /// ToOmniPermission reads Grantees back as Columns.
    /// </summary>
    internal PermissionNode ToBasePermission(Omni.Ast.Permission permission)
    {
        PermissionNode tSqlPermission = new(permission.TextRange);
        tSqlPermission.SetPermission(ToTsqlPermissionType(permission.Type));
        tSqlPermission.Grantees.AddRange(permission.Columns.Select(ToTsqlIdentifier));

        return tSqlPermission;
    }

    internal Omni.Ast.Permission ToOmniPermission(PermissionNode permission) => new(permission.TextRange)
    {
        Type = ToOmniPermissionType(permission.GetPermission()),
        Columns = permission.Grantees.Select(ToOmniIdentifier).ToArray(),
    };

    /// <summary>
    /// The aggregate function goes in Primary, the pivot column in Name, and the pivoted column
    /// identifiers in Items, in their original order.
    /// </summary>
    internal WithClauseNode ToBasePivotClause(Omni.Ast.PivotClause pivotClause)
    {
        WithClauseNode result = new(pivotClause.TextRange)
        {
            Primary = TranslateExpression(pivotClause.Function),
            Name = ToInternalFullName(pivotClause.PivotColumn),
        };

        result.Items.AddRange(pivotClause.Columns.Select(ToTsqlIdentifier));
        return result;
    }
}
