/*
 * Translates SQL Server syntax nodes to and from the neutral Omni tree for set operations, joins
 * and APPLY, JSON FOR directives and OPENJSON tables, labels, LAG, LEAD, LAST_VALUE and NTILE,
 * LEFT, LIKE, DECLARE, MERGE, NOT, NULL, ODBC escapes, ON/OFF options, OPEN cursor and
 * OPENDATASOURCE. Most members come in pairs: a ToInternal or ToBase method builds the SQL Server
 * node and a ToOmni method reads it back. Each pair reads and writes the same node slots, so a
 * round trip keeps its data even where a slot's name does not match its use. Both directions
 * recurse through shared helpers such as TranslateExpression, ToOmniExpression and the full-name
 * and identifier converters. Statement converters return arrays, here always of one element, and
 * enum mappings throw ArgumentOutOfRangeException on values they do not list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Numerics;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;
using Parser.TSQL;
using Parser.TSQL.Base;
internal partial class AstConverter
{
    /// <summary>
    /// Turns the set-operation part of a compound query into an Omni block: the right-hand query is
    /// converted recursively and the operator is mapped one to one. Only UNION, UNION ALL, EXCEPT
    /// and INTERSECT are accepted; any other join type throws.
    /// </summary>
    internal Parser.Omni.Ast.JoinedQueryBlock ToJoinedQueryBlock(JoinClause2 ast)
    {
        var omni = new Parser.Omni.Ast.JoinedQueryBlock(ast.TextRange)
        {
            Subquery = ToOmniSubquery(ast.Source),
            JoinType = ast.GetJoinType() switch
            {
                Parser.TSQL.Base.QueryJoinType.Union => Parser.Omni.QueryJoinType.Union,
                Parser.TSQL.Base.QueryJoinType.Except => Parser.Omni.QueryJoinType.Except,
                Parser.TSQL.Base.QueryJoinType.Intersect => Parser.Omni.QueryJoinType.Intersect,
                Parser.TSQL.Base.QueryJoinType.UnionAll => Parser.Omni.QueryJoinType.UnionAll,
                _ => throw new ArgumentOutOfRangeException()
            }
        };
        return omni;
    }

    /// <summary>
    /// Recursively converts a join tree. Left and Right are converted by calling this method again,
    /// so a chain such as a JOIN b JOIN c becomes nested TableReferences. A null node gives null,
    /// and the null-forgiving operators assume both sides of a join are present. Every node built
    /// here gets TextRange.Empty, so the Omni join carries no source position.
    /// </summary>
    internal Parser.Omni.Ast.TableReference? ToTableReference(ContextMergeNode? ast)
    {
        if (ast == null)
            return null;

        switch (ast.Modifier.GetJoinType())
        {
            // A cross join has no condition, so it is wrapped straight into a JoinedTable tagged
            // CrossJoin and then into a TableReference.
            case Parser.TSQL.Base.TableJoinType.CrossJoin:
            {
                var cross = new CrossJoin(TextRange.Empty)
                {
                    Left = ToOmniTableReference(ast.Left)!,
                    Right = ToOmniTableReference(ast.Right)!
                };

                // Wrap the CrossJoin inside a JoinedTable with Cross job enum
                var joinedTable = new JoinedTable(TextRange.Empty)
                {
                    Cross = cross,
                    Type = JoinedTableType.CrossJoin
                };

                return new Parser.Omni.Ast.TableReference(TextRange.Empty)
                {
                    JoinedTable = joinedTable,
                    Type = Parser.Omni.TableReferenceType.JoinedTable
                };
            }

            // The four outer and inner joins share one path. The ON condition is read from Target,
            // and ToOmniTableJoinType maps the kind, so for example LEFT OUTER JOIN keeps its side
            // on the QualifiedJoin.
            case Parser.TSQL.Base.TableJoinType.InnerJoin:
            case Parser.TSQL.Base.TableJoinType.LeftOuterJoin:
            case Parser.TSQL.Base.TableJoinType.RightOuterJoin:
            case Parser.TSQL.Base.TableJoinType.FullOuterJoin:
            {
                // Build join specification
                var spec = new JoinSpecification(TextRange.Empty)
                {
                    Condition = ToOmniExpression(ast.Target!)!,
                    Type = JoinSpecificationType.Condition
                };

                // Build qualified join object
                var qualified = new QualifiedJoin(TextRange.Empty)
                {
                    JoinType = ToOmniTableJoinType(ast.Modifier.GetJoinType()),
                    Left = ToOmniTableReference(ast.Left)!,
                    Right = ToOmniTableReference(ast.Right)!,
                    Specification = spec
                };

                // Wrap qualified join inside JoinedTable
                var joinedTable = new JoinedTable(TextRange.Empty)
                {
                    Qualified = qualified,
                    Type = JoinedTableType.QualifiedJoin
                };

                // Wrap in a TableReference
                return new Parser.Omni.Ast.TableReference(TextRange.Empty)
                {
                    JoinedTable = joinedTable,
                    Type = Parser.Omni.TableReferenceType.JoinedTable
                };
            }

            // CROSS APPLY and OUTER APPLY share one node type. The Type flag is the only
            // difference: Cross when the join type is CrossApply, otherwise Outer.
            case Parser.TSQL.Base.TableJoinType.CrossApply:
            case Parser.TSQL.Base.TableJoinType.OuterApply:
            {
                var cross = new CrossOuterApply(TextRange.Empty)
                {
                    Type = ast.Modifier.GetJoinType() == Parser.TSQL.Base.TableJoinType.CrossApply ? CrossOuterApplyType.Cross : CrossOuterApplyType.Outer,
                    Left = ToOmniTableReference(ast.Left)!,
                    Right = ToOmniTableReference(ast.Right)!
                };

                var joinedTable = new JoinedTable(TextRange.Empty)
                {
                    Apply = cross,
                    Type = JoinedTableType.CrossOuterApply
                };

                return new Parser.Omni.Ast.TableReference(TextRange.Empty)
                {
                    JoinedTable = joinedTable,
                    Type = Parser.Omni.TableReferenceType.JoinedTable
                };
            }

            // Any other join type is reported as not yet translatable rather than being dropped
            // silently.
            default:
                throw new TranspilationNotImplementedException($"Conversion of TableReference of type {ast.Modifier.GetJoinType()}");
        }
    }

    /// <summary>
    /// Maps a FOR JSON option. DirectiveValue becomes RootName, which matters only for
    /// ROOT('name'). The other two directives carry no value, so RootName is whatever
    /// ToOmniStringLiteral returns for the empty slot.
    /// </summary>
    internal JsonDirective ToJsonDirective(JsonDirectiveNode ast)
    {
        var omni = new JsonDirective(ast.TextRange)
        {
            RootName = ToOmniStringLiteral(ast.DirectiveValue),
            Type = ast.GetDirectiveType() switch
            {
                Parser.TSQL.Base.JsonDirectiveType.Root => Parser.Omni.JsonDirectiveType.Root,
                Parser.TSQL.Base.JsonDirectiveType.IncludeNullValues => Parser.Omni.JsonDirectiveType.IncludeNullValues,
                Parser.TSQL.Base.JsonDirectiveType.WithoutArrayWrapper => Parser.Omni.JsonDirectiveType.WithoutArrayWrapper,
                _ => throw new ArgumentOutOfRangeException(nameof(ast), ast.GetDirectiveType(), null)
            }
        };
        return omni;
    }

    /// <summary>
    /// A label is stored as a SingleChildStatement4 whose Body holds the name identifier.
    /// ToOmniLabel reads the same Body back.
    /// </summary>
    internal SingleChildStatement4[] ToInternalLabel(Parser.Omni.Ast.Label ast)
    {
        var omni = new SingleChildStatement4(ast.TextRange)
        {
            Body = ToTsqlIdentifier(ast.Name),
        };
        var statements = new SingleChildStatement4[] { omni };
        return statements;
    }

    internal Parser.Omni.Ast.Label ToOmniLabel(SingleChildStatement4 ast)
    {
        var omni = new Parser.Omni.Ast.Label(ast.TextRange)
        {
            Name = ToOmniIdentifier(ast.Body),
        };

        return omni;
    }

    /// <summary>
    /// The function name is fixed at build time. The three argument slots are converted in order
    /// FirstChild, ThirdChild, FourthChild, and OfType drops the ones that convert to null. With no
    /// default, for example, Expressions has two entries. Positions close up, so the array length,
    /// not the slot, tells which arguments exist.
    /// </summary>
    internal SetFunctionExpression ToLagSetFunction(ChildQuadNode ast)
    {
        var omni = new SetFunctionExpression(ast.TextRange)
        {
            Name = Parser.Omni.Ast.Identifier.Build("LAG"),
            Over = ToOmniOverClause(ast.SecondChild),
            Expressions =
            new List<Parser.Omni.Ast.Expression?>() { ToOmniExpression(ast.FirstChild), ToOmniExpression(ast.ThirdChild), ToOmniExpression(ast.FourthChild) }
                .OfType<Parser.Omni.Ast.Expression>()
                .ToArray(),
            Type = SetFunctionExpressionType.AggregateOrAnalytic
        };
        return omni;
    }

    /// <summary>
    /// Fills the same slots ToLagSetFunction reads: the value goes in FirstChild, the offset in
    /// ThirdChild, the default in FourthChild and the OVER clause in SecondChild.
    /// </summary>
    internal ChildQuadNode ToInternalLag(Parser.Omni.Ast.LagFunction ast)
    {
        var omni = new ChildQuadNode(ast.TextRange)
        {
            FirstChild = TranslateExpression(ast.Expression),
            ThirdChild = TranslateExpression(ast.Offset),
            FourthChild = TranslateExpression(ast.Default),
            SecondChild = ToBaseOverClause(ast.Over),
        };

        return omni;
    }

    /// <summary>
    /// LAST_VALUE needs its value expression, so a missing one throws instead of producing an empty
    /// argument list. The value is kept in DataType and the OVER clause in ColumnName, the same
    /// slots ToInternalLastValue writes.
    /// </summary>
    internal SetFunctionExpression ToLastValueSetFunction(ColumnDefinitionNode5 ast)
    {
        var expression = ToOmniExpression(ast.DataType);
        if (expression == null)
        {
            throw new TranspilationException("Expression is required for LAST VALUE");
        }

        var omni = new SetFunctionExpression(ast.TextRange)
        {
            Name = Parser.Omni.Ast.Identifier.Build("LAST_VALUE"),
            Over = ToOmniOverClause(ast.ColumnName),
            Expressions = new[] { expression },
            Type = SetFunctionExpressionType.AggregateOrAnalytic
        };
        return omni;
    }

    internal ColumnDefinitionNode5 ToInternalLastValue(Parser.Omni.Ast.LastValueFunction ast)
    {
        var omni = new ColumnDefinitionNode5(ast.TextRange)
        {
            DataType = TranslateExpression(ast.Expression),
            ColumnName = ToBaseOverClause(ast.Over),
        };
        return omni;
    }

    /// <summary>
    /// LEAD is held in a ScopedBlock: Condition is the value, ElseBranch the offset, Finalizer the
    /// default and Body the OVER clause. As with LAG, null arguments are filtered out, so LEAD(x)
    /// OVER (...) yields a single expression.
    /// </summary>
    internal SetFunctionExpression ToLeadSetFunction(ScopedBlock ast)
    {
        var omni = new SetFunctionExpression(ast.TextRange)
        {
            Name = Parser.Omni.Ast.Identifier.Build("LEAD"),
            Over = ToOmniOverClause(ast.Body),
            Expressions =
            new List<Parser.Omni.Ast.Expression?>() { ToOmniExpression(ast.Condition), ToOmniExpression(ast.ElseBranch), ToOmniExpression(ast.Finalizer) }
                .OfType<Parser.Omni.Ast.Expression>()
                .ToArray(),
            Type = SetFunctionExpressionType.AggregateOrAnalytic
        };
        return omni;
    }

    internal ScopedBlock ToInternalLead(Parser.Omni.Ast.LeadFunction ast)
    {
        var omni = new ScopedBlock(ast.TextRange)
        {
            Condition = TranslateExpression(ast.Expression),
            ElseBranch = TranslateExpression(ast.Offset),
            Finalizer = TranslateExpression(ast.Default),
            Body = ToBaseOverClause(ast.Over),
        };
        return omni;
    }

    /// <summary>
    /// LEFT(str, n): the character expression goes in LeftTyped and the count in RightTyped,
    /// mirrored by ToOmniLeft.
    /// </summary>
    internal BinaryTypedNode ToInternalLeft(Parser.Omni.Ast.LeftFunction ast)
    {
        var omni = new BinaryTypedNode(ast.TextRange)
        {
            LeftTyped = TranslateExpression(ast.CharExpression),
            RightTyped = TranslateExpression(ast.NumChars),
        };
        return omni;
    }

    internal Parser.Omni.Ast.LeftFunction ToOmniLeft(BinaryTypedNode ast)
    {
        var omni = new Parser.Omni.Ast.LeftFunction(ast.TextRange)
        {
            CharExpression = ToOmniExpression(ast.LeftTyped),
            NumChars = ToOmniExpression(ast.RightTyped),
        };
        return omni;
    }

    /// <summary>
    /// When the Omni LIKE is case-insensitive, both sides are wrapped in a tsql_ci call, so a ILIKE
    /// 'x%' becomes tsql_ci(a) LIKE tsql_ci('x%'). There is no flag for this on the SQL Server
    /// node, so ToOmniLike sees only the two function calls.
    /// </summary>
    internal BinaryPredicateNode ToInternalLike(Parser.Omni.Ast.LikeExpression ast)
    {
        var like = TranslateExpression(ast.Expression);
        var pattern = TranslateExpression(ast.Pattern);

        if (ast.CaseInsensitive)
        {
            like = BuildFunctionCall(ast.TextRange, "tsql_ci", new SqlExpression[] { like });
            pattern = BuildFunctionCall(ast.TextRange, "tsql_ci", new SqlExpression[] { pattern });
        }

        var omni = new BinaryPredicateNode(ast.TextRange)
        {
            LeftOperand = like,
        };
        omni.SetIsNegated(ast.Not);
        omni.RightOperand = pattern;
        // The `as` cast keeps the escape only when it translates to a quoted string literal; any
        // other expression, or none, leaves Escape null.
        omni.Escape = TranslateExpression(ast.Escape) as QuotedStringLiteral;
        return omni;
    }

    /// <summary>
    /// The NOT in NOT LIKE travels through the node's negation flag. ESCAPE is read back as a
    /// string literal.
    /// </summary>
    internal Parser.Omni.Ast.LikeExpression ToOmniLike(BinaryPredicateNode ast)
    {
        var omni = new Parser.Omni.Ast.LikeExpression(ast.TextRange)
        {
            Expression = ToOmniExpression(ast.LeftOperand),
            Pattern = ToOmniExpression(ast.RightOperand),
            Not = ast.GetIsNegated(),
            Escape = ToOmniStringLiteral(ast.Escape)
        };
        return omni;
    }

    /// <summary>
    /// Accepts only a declaration with exactly one item. The list pattern [{ } item] fails on an
    /// empty list, on two or more items and on a single null item, and each of those cases throws.
    /// </summary>
    internal DeclareVariableStatement[] ToInternalDeclare(Parser.Omni.Ast.VariableDeclaration ast)
    {
        if (ast.Items is not [{ } item])
        {
            throw new Exception("Probably shouldn't happen");
        }

        return ToInternalDeclareItem(item);
    }

    /// <summary>
    /// Builds a DECLARE of kind Variables holding one DeclaredTypeNode: the name becomes a variable
    /// reference, and the data type and optional default value are converted alongside it.
    /// </summary>
    internal DeclareVariableStatement[] ToInternalDeclareItem(Parser.Omni.Ast.VariableDeclarationItem ast)
    {
        var omni = new DeclareVariableStatement(ast.TextRange);
        omni.SetDeclareType(Parser.TSQL.Base.DeclareType.Variables);

        var declaration = new DeclaredTypeNode(ast.TextRange)
        {
            Identifier = ToVariableReference(ast.Name),
            DataType = ToBaseDataType(ast.VarDataType),
            Value = TranslateExpression(ast.Default),
        };
        declaration.SetIsNullable(ast.NotNull);

        omni.Declarations.Add(declaration);
        return [omni];
    }

    /// <summary>
    /// Reverse of ToInternalDeclareItem, reading the same Identifier, DataType and Value slots and
    /// the same nullable flag.
    /// </summary>
    internal Parser.Omni.Ast.VariableDeclarationItem ToOmniDeclareItem(DeclaredTypeNode ast)
    {
        return new Parser.Omni.Ast.VariableDeclarationItem(ast.TextRange)
        {
            Name = ToOmniIdentifier(ast.Identifier),
            VarDataType = ToOmniDataType(ast.DataType),
            Default = ToOmniExpression(ast.Value),
            NotNull = ast.GetIsNullable(),
        };
    }

    /// <summary>
    /// One WHEN MATCHED action. Its SET items are converted one by one into the Actions list, and
    /// the matched kind goes through ToTsqlMergeMatchedType.
    /// </summary>
    internal MergeAction ToInternalMergeMatched(Parser.Omni.Ast.MergeMatched ast)
    {
        var omni = new MergeAction(ast.TextRange);
        omni.SetMatchedType(ToTsqlMergeMatchedType(ast.Type));
        omni.Actions.AddRange(ast.SetItems.Select(ToTsqlSetClauseItem));
        return omni;
    }

    /// <summary>
    /// Reads Actions back with ConvertUpdateSetClauseItem. The result is always an array, possibly
    /// empty, never null.
    /// </summary>
    internal Parser.Omni.Ast.MergeMatched ToOmniMergeMatched(MergeAction ast)
    {
        var omni = new Parser.Omni.Ast.MergeMatched(ast.TextRange)
        {
            Type = ToOmniMergeMatchedType(ast.GetMatchedType()),
            SetItems = ast.Actions.Select(ToOmniSetClauseItem).ToArray()
        };
        return omni;
    }

    /// <summary>
    /// MergeWhenClause slots hold the match item's parts: ThenAction is the matched condition,
    /// ElseAction the not-matched condition and Condition the target-not-matched clause. The two
    /// action lists are filled only when the Omni arrays are non-null and non-empty, so null and
    /// empty both leave them as constructed.
    /// </summary>
    internal MergeWhenClause ToInternalMergeMatchItem(Parser.Omni.Ast.MergeMatchItem ast)
    {
        var omni = new MergeWhenClause(ast.TextRange)
        {
            ThenAction = TranslateExpression(ast.MatchedCondition),
            ElseAction = TranslateExpression(ast.NotMatchedCondition),
            Condition = ToInternalMergeNotMatched(ast.TargetNotMatched),
        };
        omni.SetMatchType(ToTsqlMergeMatchType(ast.Type));

        if (ast.MatchedList is { Length: > 0 })
        {
            omni.MatchedActions.AddRange(ast.MatchedList.Select(ToInternalMergeMatched));
        }

        if (ast.SourceNotMatchedList is { Length: > 0 })
        {
            omni.NotMatchedActions.AddRange(ast.SourceNotMatchedList.Select(ToInternalMergeMatched));
        }

        return omni;
    }

    /// <summary>
    /// Mirror of ToInternalMergeMatchItem. Here both lists always come back as arrays, so a null
    /// list on the way in returns as an empty array.
    /// </summary>
    internal Parser.Omni.Ast.MergeMatchItem ToOmniMergeMatchItem(MergeWhenClause ast)
    {
        var omni = new Parser.Omni.Ast.MergeMatchItem(ast.TextRange)
        {
            MatchedCondition = ToOmniExpression(ast.ThenAction),
            NotMatchedCondition = ToOmniExpression(ast.ElseAction),
            TargetNotMatched = ToOmniMergeNotMatched(ast.Condition),
            Type = ToOmniMergeMatchType(ast.GetMatchType()),
            MatchedList = ast.MatchedActions.Select(ToOmniMergeMatched).ToArray(),
            SourceNotMatchedList = ast.NotMatchedActions.Select(ToOmniMergeMatched).ToArray()
        };
        return omni;
    }

    /// <summary>
    /// A null clause stays null. Otherwise the INSERT values go into Actions and the column names
    /// into Columns, each only when the array has items.
    /// </summary>
    internal MergeNotMatchedClause? ToInternalMergeNotMatched(Parser.Omni.Ast.MergeNotMatched? ast)
    {
        if (ast is null)
            return null;

        var omni = new MergeNotMatchedClause(ast.TextRange);
        omni.SetMergeNotMatchedType(ToTsqlMergeNotMatchedType(ast.Type));

        if (ast.Values is { Length: > 0 })
        {
            omni.Actions.AddRange(ast.Values.Select(TranslateExpression));
        }

        if (ast.Columns is { Length: > 0 })
        {
            omni.Columns.AddRange(ast.Columns.Select(ToInternalFullName));
        }

        return omni;
    }

    /// <summary>
    /// Null gives null. Columns and Values are always materialized, so an absent list reads back as
    /// an empty array.
    /// </summary>
    internal Parser.Omni.Ast.MergeNotMatched? ToOmniMergeNotMatched(MergeNotMatchedClause? ast)
    {
        if (ast is null)
            return null;

        var omni = new Parser.Omni.Ast.MergeNotMatched(ast.TextRange)
        {
            Type = ToOmniMergeNotMatchedType(ast.GetMergeNotMatchedType()),
            Columns = ast.Columns.Select(ToOmniFullName).ToArray(),
            Values = ast.Actions.Select(ToOmniExpression).ToArray()
        };
        return omni;
    }

    /// <summary>
    /// MergeStatement8's slots are reused under other names: Target holds the WITH clause, Source
    /// the target table, WhenMatched the TOP, Subquery the alias, Predicate the USING source, Alias
    /// the ON condition and Ordering the OUTPUT clause. ToOmniMerge reads the same slots, so both
    /// sides must change together.
    /// </summary>
    internal MergeStatement8[] ToInternalMerge(Parser.Omni.Ast.Merge ast)
    {
        var omni = new MergeStatement8(ast.TextRange)
        {
            Target = ToWithModel(ast.With),
            Source = ToInternalFullName(ast.TableName),

            WhenMatched = ConvertTop(ast.Top),

            Subquery = ToTsqlIdentifier(ast.Alias),
            Predicate = ConvertTableReference(ast.TableSource),

            Alias = TranslateExpression(ast.MergeCondition),

            Ordering = ToBaseOutputClause(ast.Output),
            QueryOption = ToBaseOptionClause(ast.Option)
        };

        // Table hints are appended to WhenNotMatched.Elements, and each WHEN clause becomes one
        // entry in Actions, keeping its order.
        if (ast.Hints is not null)
        {
            omni.WhenNotMatched.Elements.AddRange(ast.Hints.Select(ToBaseTableHint));
        }

        if (ast.Matches is not null)
        {
            omni.Actions.AddRange(ast.Matches.Select(ToInternalMergeMatchItem));
        }

        return [omni];
    }

    /// <summary>
    /// Reads back the slot layout described for ToInternalMerge. The null-conditional on
    /// WhenNotMatched makes Hints null when that slot is empty. Matches is always an array.
    /// </summary>
    internal Parser.Omni.Ast.Merge ToOmniMerge(MergeStatement8 ast)
    {
        var omni = new Parser.Omni.Ast.Merge(ast.TextRange)
        {
            With = ToWithClause(ast.Target),
            TableName = ToOmniFullName(ast.Source),
            Top = ToOmniTop(ast.WhenMatched),
            Alias = ToOmniIdentifier(ast.Subquery),
            TableSource = ToOmniTableReference(ast.Predicate),
            MergeCondition = ToOmniExpression(ast.Alias),
            Output = ToOmniOutputClause(ast.Ordering),
            For = ToOmniSqlServerForClause(ast.Filter),
            Option = ToOmniOptionClause(ast.QueryOption)
        };
        omni.Hints = ast.WhenNotMatched?.Elements.Select(ToOmniTableHint).ToArray();
        omni.Matches = ast.Actions.Select(ToOmniMergeMatchItem).ToArray();

        return omni;
    }

    /// <summary>
    /// The money literal keeps the text from the node's name, so no numeric parsing happens here.
    /// </summary>
    internal MoneyLiteral ToOmniMoneyLiteral(NamedLiteral ast)
    {
        var omni = new MoneyLiteral(ast.GetName(), ast.TextRange);
        return omni;
    }

    /// <summary>
    /// NEXT VALUE FOR: First holds the sequence name and Second the optional OVER (ORDER BY ...).
    /// </summary>
    internal NextValueForFunction ToOmniNextValueFor(ExpressionPairNode ast)
    {
        var omni = new NextValueForFunction(ast.TextRange)
        {
            SequenceName = ToOmniFullName(ast.First),
            OverOrderBy = ToOmniOrderByClause(ast.Second)
        };
        return omni;
    }

    /// <summary>
    /// Logical NOT wraps a single operand held in Inner5, and ToOmniNot reads the same slot.
    /// </summary>
    internal WrapperNode10 ToInternalNot(Parser.Omni.Ast.NotExpression ast)
    {
        var omni = new WrapperNode10(ast.TextRange)
        {
            Inner5 = TranslateExpression(ast.Expression)
        };
        return omni;
    }

    internal Parser.Omni.Ast.NotExpression ToOmniNot(WrapperNode10 ast)
    {
        var omni = new Parser.Omni.Ast.NotExpression(ast.TextRange)
        {
            Expression = ToOmniExpression(ast.Inner5)
        };
        return omni;
    }

    /// <summary>
    /// The group count is required, so a missing operand throws. Body carries the OVER clause.
    /// </summary>
    internal SetFunctionExpression ToNtileSetFunction(WrappedOperandNode ast)
    {
        var numberOfGroups = ToOmniExpression(ast.Operand);
        if (numberOfGroups is null)
        {
            throw new TranspilationException("## is required for NTILE");
        }

        var omni = new SetFunctionExpression(ast.TextRange)
        {
            Type = SetFunctionExpressionType.AggregateOrAnalytic,
            Over = ToOmniOverClause(ast.Body),
            Name = Parser.Omni.Ast.Identifier.Build("NTILE"),
            Expressions = new[] { numberOfGroups },
        };
        return omni;
    }

    internal WrappedOperandNode ToInternalNtile(Parser.Omni.Ast.NtileFunction ast)
    {
        var omni = new WrappedOperandNode(ast.TextRange)
        {
            Operand = TranslateExpression(ast.NumberOfGroups),
            Body = ToBaseOverClause(ast.Over),
        };
        return omni;
    }

    /// <summary>
    /// A NULL literal and an empty statement carry no children. These four converters copy only the
    /// source range.
    /// </summary>
    internal EmptyTypedNode ToInternalNullExpression(Parser.Omni.Ast.NullExpression ast)
    {
        var omni = new EmptyTypedNode(ast.TextRange);
        return omni;
    }

    internal Parser.Omni.Ast.NullExpression ToOmniNullExpression(EmptyTypedNode ast)
    {
        var omni = new Parser.Omni.Ast.NullExpression(ast.TextRange);
        return omni;
    }

    internal EmptyStatement[] ToInternalNullStatement(Parser.Omni.Ast.NullStatement ast)
    {
        var omni = new EmptyStatement(ast.TextRange);
        return [omni];
    }

    internal Parser.Omni.Ast.NullStatement ToOmniNullStatement(EmptyStatement ast)
    {
        var omni = new Parser.Omni.Ast.NullStatement(ast.TextRange);
        return omni;
    }

    /// <summary>
    /// An ODBC escape such as {d '...'} or {fn ...} is split into a function part and a literal
    /// part, converted independently. The escape kind maps one to one between the two enums.
    /// </summary>
    internal OdbcExpressionNode ToInternalOdbc(Parser.Omni.Ast.OdbcExpression ast)
    {
        var omni = new OdbcExpressionNode(ast.TextRange)
        {
            LeftOperand = ToInternalStandardFunction(ast.Function),
            RightOperand = ToBaseStringLiteral(ast.Literal),
        };
        omni.SetExpressionType(ast.Type switch
        {
            Parser.Omni.OdbcExpressionType.Unknown => Parser.TSQL.Base.OdbcExpressionType.Unknown,
            Parser.Omni.OdbcExpressionType.Function => Parser.TSQL.Base.OdbcExpressionType.Function,
            Parser.Omni.OdbcExpressionType.Date => Parser.TSQL.Base.OdbcExpressionType.Date,
            Parser.Omni.OdbcExpressionType.Time => Parser.TSQL.Base.OdbcExpressionType.Time,
            Parser.Omni.OdbcExpressionType.TimeStamp => Parser.TSQL.Base.OdbcExpressionType.TimeStamp,
            _ => throw new ArgumentOutOfRangeException(nameof(ast), ast.Type, null)
        });
        return omni;
    }

    /// <summary>
    /// Mirror of ToInternalOdbc, using the same Left and Right operand slots.
    /// </summary>
    internal Parser.Omni.Ast.OdbcExpression ToOmniOdbc(OdbcExpressionNode ast)
    {
        var omni = new Parser.Omni.Ast.OdbcExpression(ast.TextRange)
        {
            Function = ToOmniStandardFunction(ast.LeftOperand),
            Literal = ToOmniStringLiteral(ast.RightOperand),
            Type = ast.GetExpressionType() switch
            {
                Parser.TSQL.Base.OdbcExpressionType.Unknown => Parser.Omni.OdbcExpressionType.Unknown,
                Parser.TSQL.Base.OdbcExpressionType.Function => Parser.Omni.OdbcExpressionType.Function,
                Parser.TSQL.Base.OdbcExpressionType.Date => Parser.Omni.OdbcExpressionType.Date,
                Parser.TSQL.Base.OdbcExpressionType.Time => Parser.Omni.OdbcExpressionType.Time,
                Parser.TSQL.Base.OdbcExpressionType.TimeStamp => Parser.Omni.OdbcExpressionType.TimeStamp,
                _ => throw new ArgumentOutOfRangeException(nameof(ast), ast.GetExpressionType(), null)
            }
        };
        return omni;
    }

    /// <summary>
    /// Null passes through as null. Invalid is mapped rather than rejected, so an unset option
    /// survives a round trip; only values outside the three listed throw.
    /// </summary>
    internal OnOffOptionNode? ToInternalOnOff(Parser.Omni.Ast.OnOff? ast)
    {
        if (ast is null)
            return null;

        var omni = new OnOffOptionNode(ast.TextRange);
        omni.SetOnOff(ast.Value switch
        {
            Parser.Omni.OnOffType.Invalid => Parser.TSQL.Base.OnOffType.Invalid,
            Parser.Omni.OnOffType.On => Parser.TSQL.Base.OnOffType.On,
            Parser.Omni.OnOffType.Off => Parser.TSQL.Base.OnOffType.Off,
            _ => throw new ArgumentOutOfRangeException(nameof(ast.Value), ast.Value, null)
        });
        return omni;
    }

    internal Parser.Omni.Ast.OnOff? ToOmniOnOff(OnOffOptionNode? ast)
    {
        if (ast is null)
            return null;

        var omni = new Parser.Omni.Ast.OnOff(ast.TextRange)
        {
            Value = ast.GetOnOff() switch
            {
                Parser.TSQL.Base.OnOffType.Invalid => Parser.Omni.OnOffType.Invalid,
                Parser.TSQL.Base.OnOffType.On => Parser.Omni.OnOffType.On,
                Parser.TSQL.Base.OnOffType.Off => Parser.Omni.OnOffType.Off,
                _ => throw new ArgumentOutOfRangeException("Value", ast.GetOnOff(), null)
            }
        };
        return omni;
    }

    /// <summary>
    /// Only the ObjectIdentifier of the converted cursor name is kept. The GLOBAL keyword is stored
    /// in the statement's negation flag, which ToOmniOpenCursor reads back as Global.
    /// </summary>
    internal NegatableStatement[] ToInternalOpenCursor(Parser.Omni.Ast.OpenCursor ast)
    {
        var omni = new NegatableStatement(ast.TextRange)
        {
            Body = ToInternalFullName(ast.Cursor).ObjectIdentifier,
        };
        omni.SetNegated(ast.Global);
        return [omni];
    }

    /// <summary>
    /// The single identifier is rebuilt into a full name with AsFullName, since the Omni cursor is
    /// a full name.
    /// </summary>
    internal Parser.Omni.Ast.OpenCursor ToOmniOpenCursor(NegatableStatement ast)
    {
        var omni = new Parser.Omni.Ast.OpenCursor(ast.TextRange)
        {
            Cursor = ToOmniIdentifier(ast.Body).AsFullName(),
            Global = ast.GetNegated(),
        };
        return omni;
    }

    /// <summary>
    /// OPENDATASOURCE's three strings go into a ComparisonNode: provider in Left, init string in
    /// Right and suffix in Operator.
    /// </summary>
    internal ComparisonNode ToInternalOpenDataSource(Parser.Omni.Ast.OpenDataSource ast)
    {
        var omni = new ComparisonNode(ast.TextRange)
        {
            Left = ToBaseStringLiteral(ast.Provider),
            Right = ToBaseStringLiteral(ast.InitString),
            Operator = ToInternalFullName(ast.Suffix)
        };
        return omni;
    }

    internal Parser.Omni.Ast.OpenDataSource ToOmniOpenDataSource(ComparisonNode ast)
    {
        var omni = new Parser.Omni.Ast.OpenDataSource(ast.TextRange)
        {
            Provider = ToOmniStringLiteral(ast.Left),
            InitString = ToOmniStringLiteral(ast.Right),
            Suffix = ToOmniFullName(ast.Operator)
        };
        return omni;
    }

    /// <summary>
    /// With no WITH column list, OPENJSON returns key/value/type rows. In that case three fixed
    /// columns are generated and the default path is strict $.*, so each member becomes a row. With
    /// explicit columns the default path is lax $. A path given in the source always overrides the
    /// default.
    /// </summary>
    internal Parser.Omni.Ast.JsonTable ToOmniJsonTable(TableOptionsNode5 ast)
    {
        var isKeyValueShape = !(ast.Options != null && ast.Options.Count > 0);

        Parser.Omni.Ast.JsonColumnDefinition[] columnDefinitions = ast.Options is { Count: > 0 } columns
            ? columns.Select(ToOmniJsonColumn).ToArray()
            : [
                MakeJsonColumn("Key", false),
                MakeJsonColumn("Value", true),
                MakeJsonColumn("Type", false)
            ];


        var omni = new Parser.Omni.Ast.JsonTable(ast.TextRange)
        {
            Expression = ToOmniExpression(ast.Name),
            Path = ToOmniStringLiteral(ast.Value) ?? new Parser.Omni.Ast.StringLiteral(isKeyValueShape ? "strict $.*" : "lax $", TextRange.Empty),
            ColumnsClause = new JsonColumnsClause(TextRange.Empty)
            {
                Columns = columnDefinitions
            },
            OnErrorOrEmpty = [],
            IsKeyValueShape = isKeyValueShape
        };

        return omni;
    }

    /// <summary>
    /// When the column has no explicit JSON path, the column name supplies one: a column Price
    /// becomes $.Price. A missing Target leaves just $.
    /// </summary>
    internal Parser.Omni.Ast.JsonColumnDefinition ToOmniJsonColumn(SelectClauseNode ast)
    {
        // If the path element is null, use the default, which is the column name in TSQL
        var path = ToOmniStringLiteral(ast.Filter) ?? new Parser.Omni.Ast.StringLiteral("$." + ast.Target?.Name, TextRange.Empty);

        var omni = new Parser.Omni.Ast.JsonColumnDefinition(TextRange.Empty)
        {
            ColumnName = ToOmniIdentifier(ast.Target),
            DataType = ToOmniDataType(ast.Source),
            Path = path,
            Type = Parser.Omni.JsonColumnDefinitionType.Standard,
            ValueOnEmptyOrErrorClauses = [],
            QueryOnEmptyOrErrorClauses = [],
        };

        return omni;
    }

    /// <summary>
    /// Builds one of the generated Key, Value or Type columns. The path selects the member named
    /// after the column, for example strict $ ? (@.key == "Value").value. Only the Value column is
    /// typed JSON with FormatJson set; the other two are NVarchar.
    /// </summary>
    private Parser.Omni.Ast.JsonColumnDefinition MakeJsonColumn(string column, bool valueColumn)
    {
        var dataType = valueColumn
            ? new Parser.Omni.Ast.DataTypeDefinition(TextRange.Empty)
            {
                Type = OmniType.Json
            }
            : new Parser.Omni.Ast.DataTypeDefinition(TextRange.Empty)
            {
                Type = OmniType.NVarchar
            };

        var omni = new Parser.Omni.Ast.JsonColumnDefinition(TextRange.Empty)
        {
            ColumnName = ToOmniIdentifier(SimpleName.Create(column)),
            Type = Parser.Omni.JsonColumnDefinitionType.Standard,
            DataType = dataType,
            Path = new Parser.Omni.Ast.StringLiteral($"strict $ ? (@.key == \"{column}\").value", TextRange.Empty),
            FormatJson = valueColumn,
            ValueOnEmptyOrErrorClauses = [],
            QueryOnEmptyOrErrorClauses = [],
        };

        return omni;
    }
}
