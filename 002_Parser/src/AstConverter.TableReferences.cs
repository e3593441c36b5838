/*
 * Translates table sources, joins, VALUES lists, THROW, TOP, TRIM, TRUNCATE and cast-style calls
 * between the Omni syntax tree and the T-SQL syntax tree, with one method per construct for each
 * direction. Each T-SQL TableSourceNode keeps its payload in a slot chosen by its source type, so
 * a forward converter and its reverse must read and write the same slot for a round trip to
 * survive. Join conversion recurses through ConvertTableReference for both sides. The date/time
 * helpers give a conservative yes/no and answer false for any shape they don't recognise.
 */
using Parser.Base;
using Parser.Omni.Ast;
using Parser.Omni.Extensions;
using Parser.TSQL;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;
using System.Linq;
using Omni = Parser.Omni;

partial class AstConverter
{
    /// <summary>
    /// Builds a fresh TableSourceNode per case, sets its source type first, then fills the one slot
    /// that ToOmniTableReference reads back for that type. Any reference type not listed here
    /// throws ArgumentOutOfRangeException.
    /// </summary>
    internal TableSourceNode ConvertTableReference(Omni.Ast.TableReference node)
    {
        switch (node.Type)
        {
            case Omni.TableReferenceType.TableNameAlias:
                {
                    var tableSource = new TableSourceNode(node.TextRange);
                    tableSource.SetSourceType(TableSourceType.TableNameAlias);
                    // The table name with its optional alias is stored in TableReference, which
                    // the TableNameAlias branch of ToOmniTableReference reads.
                    tableSource.TableReference = ToBaseTableNameAlias(node.NameAlias);
                    return tableSource;
                }
            case Omni.TableReferenceType.JoinedTable:
                {
                    var tableSource = new TableSourceNode(node.TextRange);
                    tableSource.SetSourceType(TableSourceType.JoinedTable);
                    var join = node.JoinedTable;
                    switch (join.Type)
                    {
                        case Omni.JoinedTableType.CrossJoin:
                            {
                                // Both sides are converted recursively, so nested joins become a
                                // tree of ContextMergeNode values. A cross join has no condition,
                                // so Target stays unset.
                                var crossJoin = join.Cross;
                                var joinedTable = new ContextMergeNode(node.TextRange)
                                {
                                    Left = ConvertTableReference(crossJoin.Left),
                                    Right = ConvertTableReference(crossJoin.Right)
                                };
                                var joinSpecification = new TableJoinNode2(crossJoin.TextRange);
                                joinSpecification.SetJoinType(TableJoinType.CrossJoin);
                                joinedTable.Modifier = joinSpecification;
                                tableSource.JoinedTable = joinedTable;
                                return tableSource;
                            }
                        case Omni.JoinedTableType.NaturalJoin:
                            throw new ArgumentOutOfRangeException();
                        case Omni.JoinedTableType.QualifiedJoin:
                            {
                                // An explicit ON condition wins; otherwise a USING column list is
                                // expanded into an equality chain, and Target is null when neither
                                // yields a condition.
                                var qualifiedJoin = join.Qualified;
                                var joinedTable = new ContextMergeNode(node.TextRange)
                                {
                                    Left = ConvertTableReference(qualifiedJoin.Left),
                                    Right = ConvertTableReference(qualifiedJoin.Right),
                                    Target = qualifiedJoin.Specification?.Condition is { } condition
                                        ? TranslateExpression(condition)
                                        : BuildJoinConditionFromNamedColumns(qualifiedJoin)
                                };
                                var joinSpecification = new TableJoinNode2(qualifiedJoin.TextRange);
                                // The join hint is carried separately from the join type and may
                                // be absent, as its nullable converter suggests.
                                joinSpecification.SetJoinType(ConvertTableJoinType(qualifiedJoin.JoinType));
                                joinSpecification.SetJoinHintType(ToTsqlNullableTableJoinHintType(qualifiedJoin.Hint));
                                joinedTable.Modifier = joinSpecification;
                                tableSource.JoinedTable = joinedTable;
                                return tableSource;
                            }
                        case Omni.JoinedTableType.CrossOuterApply:
                            {
                                // APPLY has no join condition either; only the Cross flavour maps
                                // to CrossApply, and every other value becomes OuterApply.
                                var crossOuterApply = join.Apply;
                                var joinedTable = new ContextMergeNode(node.TextRange)
                                {
                                    Left = ConvertTableReference(crossOuterApply.Left),
                                    Right = ConvertTableReference(crossOuterApply.Right)
                                };
                                var joinSpecification = new TableJoinNode2(crossOuterApply.TextRange);
                                joinSpecification.SetJoinType(crossOuterApply.Type == Omni.CrossOuterApplyType.Cross
                                    ? TableJoinType.CrossApply
                                    : TableJoinType.OuterApply);
                                joinedTable.Modifier = joinSpecification;
                                tableSource.JoinedTable = joinedTable;
                                return tableSource;
                            }
                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                }

            case Omni.TableReferenceType.DerivedTable:
                {
                    var tableSource = new TableSourceNode(node.TextRange);
                    tableSource.SetSourceType(TableSourceType.DerivedTable);
                    // The derived table goes into SampleClause because ToOmniTableReference reads
                    // it back from there through ConvertDerivedTable.
                    tableSource.SampleClause = ToInternalDerivedTable(node.DerivedTable);
                    return tableSource;
                }
            case Omni.TableReferenceType.Variable:
                {
                    var tableSource = new TableSourceNode(node.TextRange);
                    tableSource.SetSourceType(TableSourceType.Variable);
                    // Table variables travel in WhereClause, matching the Variable branch of
                    // ToOmniTableReference.
                    tableSource.WhereClause = ToVariableTableSourceNode(node.Variable);
                    return tableSource;
                }
            case Omni.TableReferenceType.Function:
                {
                    var tableSource = new TableSourceNode(node.TextRange);
                    tableSource.SetSourceType(TableSourceType.UserDefinedFunction);
                    // Table-valued function calls travel in PivotClause; the reverse direction
                    // checks this slot for an XmlNodes target before treating it as an ordinary
                    // function.
                    tableSource.PivotClause = ConvertFunctionTableReference(node.Function);
                    return tableSource;
                }
            case Omni.TableReferenceType.OpenXml:
                {
                    var tableSource = new TableSourceNode(node.TextRange);
                    tableSource.SetSourceType(TableSourceType.OpenXml);
                    // OPENXML travels in UnpivotClause, PIVOT in HintClause and UNPIVOT in
                    // ForClause, each mirrored by the reverse branches below.
                    tableSource.UnpivotClause = ToBaseOpenXmlClause(node.OpenXml);
                    return tableSource;
                }
            case Omni.TableReferenceType.Pivot:
                {
                    var tableSource = new TableSourceNode(node.TextRange);
                    tableSource.SetSourceType(TableSourceType.Pivot);
                    tableSource.HintClause = ToTsqlPivotedTable(node.Pivot);
                    return tableSource;
                }
            case Omni.TableReferenceType.Unpivot:
                {
                    var tableSource = new TableSourceNode(node.TextRange);
                    tableSource.SetSourceType(TableSourceType.Unpivot);
                    tableSource.ForClause = ToUnpivotedTableNode(node.Unpivot);
                    return tableSource;
                }
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Passes straight through to ConvertFunctionTableReferenceCore without changing the node.
    /// </summary>
    private TripleOperandNode ConvertFunctionTableReference(Omni.Ast.FunctionTableReference node) => ConvertFunctionTableReferenceCore(node);

    /// <summary>
    /// Rewrites a USING column list as an explicit condition, pairing each column on the left table
    /// with the same column on the right table. For USING (id, code) between aliases a and b, the
    /// loop builds (a.id = b.id) AND (a.code = b.code). A third column nests further to the left:
    /// ((c1 AND c2) AND c3). Null comes back when the list is missing or empty, or when either side
    /// has no usable name.
    /// </summary>
    private SqlExpression? BuildJoinConditionFromNamedColumns(Omni.Ast.QualifiedJoin qualifiedJoin)
    {
        if (qualifiedJoin.Specification?.NamedColumns?.Columns is { Length: > 0 } columns)
        {
            var leftName = GetTableAliasName(qualifiedJoin.Left);
            var rightName = GetTableAliasName(qualifiedJoin.Right);
            // A side that is itself a join, derived table or function has no NameAlias, so its
            // columns can't be qualified and no condition is produced.
            if (leftName is null || rightName is null)
            {
                return null;
            }

            Omni.Ast.Expression? condition = null;

            foreach (var column in columns)
            {
                var compare = new Omni.Ast.BinaryExpression(column.TextRange)
                {
                    LeftExpression = Omni.Ast.FullName.Build(leftName, column.Name),
                    RightExpression = Omni.Ast.FullName.Build(rightName, column.Name),
                    OperatorType = Omni.OperatorType.Equality
                };
                // The first column seeds the chain; every later one is ANDed onto the chain built
                // so far.
                condition = condition == null
                    ? compare
                    : new Omni.Ast.BinaryExpression(column.TextRange)
                    {
                        LeftExpression = condition,
                        RightExpression = compare,
                        OperatorType = Omni.OperatorType.And
                    };
            }

            // The list is non-empty here, so the loop ran at least once and condition is set.
            return TranslateExpression(condition!);
        }

        return null;
    }

    /// <summary>
    /// Prefers the alias, since the columns must be qualified the way the query names the table,
    /// and falls back to the bare object name. Returns null for any reference without a NameAlias.
    /// </summary>
    private static string? GetTableAliasName(Omni.Ast.TableReference? tableReference) =>
        tableReference?.NameAlias?.Alias?.Name ?? tableReference?.NameAlias?.Name?.Obj?.Name;

    /// <summary>
    /// Only the six listed join kinds have T-SQL equivalents; any other value throws with the
    /// offending value attached.
    /// </summary>
    private static TableJoinType ConvertTableJoinType(Omni.TableJoinType joinType)
        => joinType switch
        {
            Omni.TableJoinType.Inner => TableJoinType.InnerJoin,
            Omni.TableJoinType.LeftOuter => TableJoinType.LeftOuterJoin,
            Omni.TableJoinType.RightOuter => TableJoinType.RightOuterJoin,
            Omni.TableJoinType.FullOuter => TableJoinType.FullOuterJoin,
            Omni.TableJoinType.CrossApply => TableJoinType.CrossApply,
            Omni.TableJoinType.OuterApply => TableJoinType.OuterApply,
            _ => throw new ArgumentOutOfRangeException(nameof(joinType), joinType, null)
        };

    /// <summary>
    /// Reverses ConvertTableReference. A null input gives null, and any unlisted source type throws
    /// TranspilationNotImplementedException carrying the type name.
    /// </summary>
    internal Omni.Ast.TableReference? ToOmniTableReference(TableSourceNode? node)
    {
        if (node is null)
        {
            return null;
        }

        switch (node.GetSourceType())
        {
            case TableSourceType.TableNameAlias:
                {
                    // The range comes from the inner TableReference rather than from the whole
                    // table source.
                    return new Omni.Ast.TableReference(node.TableReference.TextRange)
                    {
                        NameAlias = ToOmniTableNameAlias(node.TableReference),
                        Type = Omni.TableReferenceType.TableNameAlias
                    };
                }
            case TableSourceType.JoinedTable:
                {
                    return ToTableReference(node.JoinedTable);
                }
            case TableSourceType.ParenthesizedJoinedTable:
                {
                    // Parentheses around a join are dropped; only the inner OperandTable is
                    // converted.
                    return ToTableReference(node.OperandTable);
                }
            case TableSourceType.DerivedTable:
                {
                    return ConvertDerivedTable(node.SampleClause);
                }
            case TableSourceType.Variable:
                {
                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        Variable = ToOmniVariableTableSource(node.WhereClause),
                        Type = Omni.TableReferenceType.Variable
                    };
                }
            case TableSourceType.UserDefinedFunction:
                {
                    // A function source whose target is bound as an XmlNodes call is rebuilt by
                    // BuildTableFunctionReference instead of as a plain function reference.
                    if (node.PivotClause is { Target.Name.Info.Type: ContextType.XmlNodes } functionTableSource)
                    {
                        return BuildTableFunctionReference(functionTableSource);
                    }

                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        Function = ToOmniFunctionTableReference(node.PivotClause),
                        Type = Omni.TableReferenceType.Function
                    };
                }
            case TableSourceType.FullTextSearchFunction:
                {
                    // Full-text search functions keep their payload in JoinHints on the T-SQL
                    // side.
                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        FullTextSearchTable = ToOmniFullTextSearchTableReference(node.JoinHints),
                        Type = Omni.TableReferenceType.FullTextSearch
                    };
                }
            case TableSourceType.OpenXml:
                {
                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        OpenXml = ToOmniOpenXmlClause(node.UnpivotClause),
                        Type = Omni.TableReferenceType.OpenXml
                    };
                }
            case TableSourceType.OpenJson:
                {
                    // For OPENJSON the alias sits on the outer reference, taken from the
                    // TailClause's table alias, rather than inside the JSON table node.
                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        JsonTable = ToOmniJsonTable(node.TailClause), Type = Omni.TableReferenceType.JsonTable,
                        Alias = ToOmniIdentifier(node.TailClause.Owner)
                    };
                }
            case TableSourceType.Pivot:
                {
                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        Pivot = ToOmniPivotedTable(node.HintClause), Type = Omni.TableReferenceType.Pivot
                    };
                }
            case TableSourceType.Unpivot:
                {
                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        Unpivot = ToOmniUnpivotedTable(node.ForClause), Alias = ToOmniIdentifier(node.ForClause?.Third),
                        Type = Omni.TableReferenceType.Unpivot
                    };
                }
            case TableSourceType.StringSplit:
                {
                    // STRING_SPLIT has no dedicated Omni reference type, so it becomes a function
                    // reference whose alias is generated from the node's output name.
                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        Type = Omni.TableReferenceType.Function,
                        Function = new Omni.Ast.FunctionTableReference(node.AnnotationNode.TextRange)
                        {
                            Function = ToOmniStringSplit(node.AnnotationNode),
                            Alias = Omni.Ast.Alias.Generate(ToOmniIdentifier(node.AnnotationNode.Fourth), null!)
                        }
                    };
                }
            case TableSourceType.Rowset:
                throw new TranspilationNotImplementedException($"{TableSourceType.Rowset} is not yet supported", null);
            case TableSourceType.GenerateSeries:
                {
                    var generateSeries = node.OrderClause;
                    // The third argument, the step, is passed only when present. A call with start
                    // and stop becomes generate_series(start, stop); adding a step gives three
                    // arguments.
                    var arguments = generateSeries.Third is not null
                        ? new Omni.Ast.Expression[]
                        {
                            ToOmniExpression(generateSeries.First),
                            ToOmniExpression(generateSeries.Second),
                            ToOmniExpression(generateSeries.Third)
                        }
                        : new Omni.Ast.Expression[]
                        {
                            ToOmniExpression(generateSeries.First),
                            ToOmniExpression(generateSeries.Second)
                        };
                    var function = Omni.Ast.StandardFunctionExpression.Build("generate_series", arguments);
                    return new Omni.Ast.TableReference(node.TextRange)
                    {
                        Type = Omni.TableReferenceType.Function,
                        Function = new Omni.Ast.FunctionTableReference(generateSeries.TextRange)
                        {
                            Function = function
                        }
                    };
                }
            case TableSourceType.VariableFunctionCall:
                {
                    // Variable function calls, such as methods called on a variable, are stored in
                    // WithClause and rebuilt by BuildXmlTableReference.
                    return BuildXmlTableReference(node.WithClause);
                }
            default:
                throw new TranspilationNotImplementedException($"Failed to transpile {node.GetSourceType()}", null);
        }
    }

    /// <summary>
    /// Wraps a converted derived table in a DerivedTable-typed reference and maps null to null.
    /// </summary>
    private Omni.Ast.TableReference? ConvertDerivedTable(DerivedTableNode? node)
    {
        if (node is null)
        {
            return null;
        }

        return new Omni.Ast.TableReference(node.TextRange)
        {
            Type = Omni.TableReferenceType.DerivedTable,
            DerivedTable = ToOmniDerivedTable(node)
        };
    }

    /// <summary>
    /// Converts each VALUES row with ConvertValuesItemToBase and keeps the rows in their original
    /// order; a null clause gives null.
    /// </summary>
    internal EntryListNode3? ConvertValuesClause(Omni.Ast.ValuesClause? node)
    {
        if (node is null)
        {
            return null;
        }

        var valuesClause = new EntryListNode3(node.TextRange);
        valuesClause.Entries.AddRange(node.Items.Select(ConvertValuesItemToBase));
        return valuesClause;
    }

    /// <summary>
    /// Mirror of ConvertValuesClause: each entry goes through ConvertValuesItemFromBase into a new
    /// array, in order.
    /// </summary>
    internal Omni.Ast.ValuesClause? ToOmniValuesClause(EntryListNode3? node)
    {
        if (node is null)
        {
            return null;
        }

        return new Omni.Ast.ValuesClause(node.TextRange)
        {
            Items = node.Entries.Select(ConvertValuesItemFromBase).ToArray()
        };
    }

    /// <summary>
    /// Decides from the tree's shape alone whether an expression evaluates to a date or time value.
    /// Column names rely on binding information, and casts rely on their target type. Wrappers such
    /// as parentheses, ISNULL/COALESCE, MAX and IIF are followed recursively. Any unrecognised
    /// shape answers false.
    /// </summary>
    private static bool IsDateTimeExpression(Omni.Ast.Expression expression)
    {
        switch (expression)
        {
            case Omni.Ast.DateLiteral:
            case Omni.Ast.TimestampLiteral:
                return true;
            // Only a name whose binding resolved to a member with a known data type qualifies;
            // unbound or untyped names fall through to false.
            case Omni.Ast.FullName { Info.EndReference: Parser.Base.Binding.MemberContextInfo { TypeInfo.DataType: { } dataType } }:
                return dataType.IsDateTime();
            case Omni.Ast.CastFunction { DataType.Type: var castTargetType }:
                return castTargetType.IsDateTime();
            case Omni.Ast.ConvertFunction { DataType.Type: var convertTargetType }:
                return convertTargetType.IsDateTime();
            // Only a parenthesised group holding exactly one expression is followed; a list such
            // as (a, b) falls through to false.
            case Omni.Ast.ParenthesizedExpression { Expressions: [{ } innerExpr] }:
                return IsDateTimeExpression(innerExpr);
            case Omni.Ast.SetFunctionExpression setFunction:
                {
                    // For ISNULL or COALESCE only the first argument is inspected. COALESCE(a, b)
                    // counts as date/time exactly when a does, whatever b is.
                    if (setFunction is
                        {
                            Name.Name: { } setFunctionName,
                            Expressions: [{ } firstExpression, ..]
                        } && MatchesDateKeyword(setFunctionName))
                    {
                        return IsDateTimeExpression(firstExpression);
                    }

                    break;
                }
            case Omni.Ast.StandardFunctionExpression funcExpr:
                {
                    // A function without a resolvable object name falls through to false.
                    var funcName = funcExpr.Name?.Obj?.Name;
                    if (funcName is not null)
                    {
                        return IsDateTimeFunctionArgument(funcName, funcExpr);
                    }

                    break;
                }
            // Niladic built-ins such as CURRENT_TIMESTAMP are judged by name alone.
            case Omni.Ast.BuiltInFunctionWithoutParameters { Name.Obj.Name: {} builtInName }:
                return IsDateTimeFunctionName(builtInName);
        }

        return false;
    }

    /// <summary>
    /// Known date/time function names answer true straight away. MAX is judged by its first
    /// argument. IIF is judged by its last argument, so IIF(c, x, y) follows y. Calls with no
    /// parameters, and every other function, give false.
    /// </summary>
    private static bool IsDateTimeFunctionArgument(string functionName, Omni.Ast.StandardFunctionExpression functionExpression)
    {
        if (IsDateTimeFunctionName(functionName))
        {
            return true;
        }

        // Upper-casing makes the MAX and IIF checks ignore case, so max(...) and Max(...) behave
        // alike.
        var normalized = functionName.ToUpperInvariant();

        switch (normalized)
        {
            case "MAX" when functionExpression.Parameters is { Length: >= 1 } maxParams:
                return IsDateTimeExpression(maxParams[0].Expression);
            case "IIF" when functionExpression.Parameters is { Length: >= 1 } iifParams:
                return IsDateTimeExpression(iifParams[^1].Expression);
        }

        return false;
    }

    /// <summary>
    /// The name is upper-cased before the comparison, so a constant written in upper case matches
    /// the name in any casing. Any name not in this list gives false.
    /// </summary>
    private protected static bool IsDateTimeFunctionName(string functionName)
    {
        var normalized = functionName.ToUpperInvariant();
        return normalized switch
        {
            BuiltInFunctionGetDate or
                BuiltInFunctionGetUtcDate or
                BuiltInFunctionGetDateTimeOffset or
                BuiltInFunctionSysDateTime or
                BuiltInFunctionSysUtcDateTime or
                BuiltInFunctionSysDateTimeOffset or
                BuiltInFunctionCurrentTimestamp => true,
            _ => false
        };
    }

    /// <summary>
    /// Ordinal, case-insensitive comparison, so ISNULL, IsNull and isnull all match.
    /// </summary>
    private static bool MatchesDateKeyword(string functionName) =>
        functionName.Equals("isnull", StringComparison.OrdinalIgnoreCase) ||
        functionName.Equals("coalesce", StringComparison.OrdinalIgnoreCase);

    /// <summary>
    /// THROW's three parts map positionally: Body holds the message, Open the error number and
    /// Close the state. ConvertThrow uses the same pairing, and the two must stay in step for a
    /// round trip.
    /// </summary>
    internal Omni.Ast.Throw ToOmniThrow(DelimitedStatement node)
    {
        return new Omni.Ast.Throw(node.TextRange)
        {
            Message = ToOmniExpression(node.Body),
            ErrorNumber = ToOmniExpression(node.Open),
            State = ToOmniExpression(node.Close)
        };
    }

    internal DelimitedStatement ConvertThrow(Omni.Ast.Throw node)
    {
        return new DelimitedStatement(node.TextRange)
        {
            Body = TranslateExpression(node.Message),
            Open = TranslateExpression(node.ErrorNumber),
            Close = TranslateExpression(node.State)
        };
    }

    /// <summary>
    /// Percent is stored in the node's Enabled flag and WITH TIES in its Forced flag. ToOmniTop
    /// reads the same flags back, so both methods must keep this pairing.
    /// </summary>
    internal ToggleOptionNode? ConvertTop(Omni.Ast.Top? node)
    {
        if (node is null)
        {
            return null;
        }

        var result = new ToggleOptionNode(node.TextRange)
        {
            Condition = TranslateExpression(node.Expression)
        };
        result.SetEnabled(node.Percent);
        result.SetForced(node.WithTies);
        return result;
    }

    internal Omni.Ast.Top? ToOmniTop(ToggleOptionNode? node)
    {
        if (node is null)
        {
            return null;
        }

        return new Omni.Ast.Top(node.TextRange)
        {
            Expression = ToOmniExpression(node.Condition),
            Percent = node.GetEnabled(),
            WithTies = node.GetForced()
        };
    }

    /// <summary>
    /// Carries the trim characters and the source expression across, then maps the trim direction
    /// one to one; an unknown direction throws.
    /// </summary>
    internal Omni.Ast.TrimFunction ConvertTrimExpression(TrimExpressionNode node)
    {
        var trimFunction = new Omni.Ast.TrimFunction(node.TextRange)
        {
            CharactersToTrim = ToOmniExpression(node.TrimCharacters),
            Expression = ToOmniExpression(node.TrimSource)
        };

        // Set the type of the TRIM function: leading, trailing, both
        trimFunction.Type = node.GetTrimType() switch
        {
            Parser.TSQL.Base.TrimType.Leading => Parser.Omni.TrimType.Leading,
            Parser.TSQL.Base.TrimType.Trailing => Parser.Omni.TrimType.Trailing,
            Parser.TSQL.Base.TrimType.Both => Parser.Omni.TrimType.Both,
            _ => throw new ArgumentOutOfRangeException(nameof(node.GetTrimType),
                node.GetTrimType(), null)
        };

        return trimFunction;
    }

    /// <summary>
    /// Without explicit characters, TRIM becomes a plain LTRIM, RTRIM or TRIM call. With characters
    /// it keeps the full TRIM syntax node. TRIM(LEADING FROM x) becomes LTRIM(x), while
    /// TRIM(TRAILING 'z' FROM x) keeps a trailing TrimExpressionNode.
    /// </summary>
    internal SqlExpression ToTsqlTrimFunction(Omni.Ast.TrimFunction node)
    {
        var expression = node.Expression;
        if (node.CharactersToTrim is null)
        {
            // We're trim with the default 'space' being trimmed
            var name = node.Type switch
            {
                Parser.Omni.TrimType.Leading => TrimFunction.Ltrim,
                Parser.Omni.TrimType.Trailing => TrimFunction.Rtrim,
                _ => TrimFunction.Trim
            };
            // The Omni expression is put into an Omni call untranslated, and
            // ToInternalStandardFunction translates the whole call, argument included.
            return ToInternalStandardFunction(Omni.Ast.StandardFunctionExpression.Build(name, [expression]));
        }

        var trimExpression = new TrimExpressionNode(node.TextRange)
        {
            TrimSource = TranslateExpression(expression),
            TrimCharacters = TranslateExpression(node.CharactersToTrim)
        };
        // Every direction other than Leading or Trailing, including Both, maps to Both.
        trimExpression.SetTrimType(node.Type switch
        {
            Parser.Omni.TrimType.Leading => Parser.TSQL.Base.TrimType.Leading,
            Parser.Omni.TrimType.Trailing => Parser.TSQL.Base.TrimType.Trailing,
            _ => Parser.TSQL.Base.TrimType.Both
        });
        return trimExpression;
    }

    /// <summary>
    /// Translates the partition number expression and maps the item kind one to one; an unknown
    /// kind throws with the value attached.
    /// </summary>
    internal TruncateItemNode ConvertTruncateItem(Omni.Ast.TruncateItem node)
    {
        var truncateItem = new TruncateItemNode(node.TextRange)
        {
            Operand = TranslateExpression(node.PartitionNumberExpression),
        };
        truncateItem.SetItemType(node.Type switch
        {
            Omni.TruncateItemType.Invalid => Parser.TSQL.Base.TruncateItemType.Invalid,
            Omni.TruncateItemType.Range => Parser.TSQL.Base.TruncateItemType.Range,
            Omni.TruncateItemType.PartitionNumberExpression => Parser.TSQL.Base.TruncateItemType.PartitionNumberExpression,
            _ => throw new ArgumentOutOfRangeException(nameof(node.Type), node.Type, null)
        });
        return truncateItem;
    }

    internal Omni.Ast.TruncateItem ToOmniTruncateItem(TruncateItemNode node)
    {
        // A range is built only when both bounds are present; with either bound missing, Range
        // stays null. The second pattern merely names Target for use inside the block.
        Omni.Ast.Range? range = null;
        if (node.Target is { First: not null, Second: not null } &&
            node.Target is var omniRange)
        {
            range = new Omni.Ast.Range(omniRange.TextRange)
            {
                LeftPartitionNumberExpression = ToOmniExpression(omniRange.First!),
                RightPartitionNumberExpression = ToOmniExpression(omniRange.Second!)
            };
        }
        var truncateItem = new Omni.Ast.TruncateItem(node.TextRange)
        {
            Type = node.GetItemType() switch
            {
                Parser.TSQL.Base.TruncateItemType.Invalid => Omni.TruncateItemType.Invalid,
                Parser.TSQL.Base.TruncateItemType.Range => Omni.TruncateItemType.Range,
                Parser.TSQL.Base.TruncateItemType.PartitionNumberExpression => Omni.TruncateItemType.PartitionNumberExpression,
                _ => throw new ArgumentOutOfRangeException(nameof(node.GetItemType), node.GetItemType(),
                    null)
            },
            PartitionNumberExpression = ToOmniExpression(node.Operand),
            Range = range
        };
        return truncateItem;
    }

    /// <summary>
    /// Produces exactly one T-SQL statement whose Header is the table name. Partition items are
    /// appended only when the list is non-null and non-empty, so TRUNCATE without partitions yields
    /// an empty Statements list.
    /// </summary>
    internal CompoundStatement2[] ConvertTruncateStatement(Omni.Ast.TruncateStatement node)
    {
        var truncateTableStatement = new CompoundStatement2(node.TextRange)
        {
            Header = ToInternalFullName(node.TableName)
        };
        if (node.TruncateItems is { Length: > 0 } truncateItems)
        {
            truncateTableStatement.Statements.AddRange(truncateItems.Select(ConvertTruncateItem));
        }
        return [truncateTableStatement];
    }

    /// <summary>
    /// Each child statement becomes one truncate item, in order; an empty list gives an empty
    /// array, never null.
    /// </summary>
    internal Omni.Ast.TruncateStatement ToOmniTruncateStatement(CompoundStatement2 node)
    {
        return new Omni.Ast.TruncateStatement(node.TextRange)
        {
            TableName = ToOmniFullName(node.Header),
            TruncateItems = node.Statements.Select(ToOmniTruncateItem).ToArray()
        };
    }

    /// <summary>
    /// The head expression and body data type become a cast, with IsTry set so it stays TRY_CAST.
    /// </summary>
    internal Omni.Ast.CastFunction ConvertTryCast(HeadBodyNode node)
    {
        return new Omni.Ast.CastFunction(node.TextRange)
        {
            Expression = ToOmniExpression(node.Head),
            DataType = ToOmniDataType(node.Body),
            IsTry = true
        };
    }

    /// <summary>
    /// With no style argument and a non-literal operand, TRY_CONVERT(int, col) becomes TRY_CAST(col
    /// AS int). A style, or a literal operand as in TRY_CONVERT(int, '12'), keeps the CONVERT form,
    /// and Style is null when no style was given.
    /// </summary>
    internal Omni.Ast.SpecificFunction ConvertSpecificFunction(TryConvertFunction node)
    {
        var expression = ToOmniExpression(node.Left);

        if (node.Right == null && !IsLiteralExpression(expression))
        {
            // TRY_CONVERT(x, y) with no style is basically TRY_CAST(x AS y)
            return new Omni.Ast.CastFunction(node.TextRange)
            {
                Expression = expression,
                DataType = ToOmniDataType(node.Source),
                IsTry = true
            };
        }

        return new Omni.Ast.ConvertFunction(node.TextRange)
        {
            Expression = expression,
            DataType = ToOmniDataType(node.Source),
            Style = ToOmniExpression(node.Right),
            IsTry = true
        };
    }

    /// <summary>
    /// Counts integer, real, money, string, hex string and NULL literals; any other expression,
    /// even a constant one, is not treated as a literal here.
    /// </summary>
    private static bool IsLiteralExpression(Omni.Ast.Expression expr)
    {
        return expr is Omni.Ast.IntegerLiteral or Omni.Ast.RealLiteral or Omni.Ast.MoneyLiteral
            or Omni.Ast.StringLiteral or Omni.Ast.NullExpression or Omni.Ast.HexStringLiteral;
    }

    /// <summary>
    /// A plain cast: IsTry stays unset, the expression comes from Source and the target type from
    /// JoinedTable.
    /// </summary>
    internal Omni.Ast.CastFunction ConvertCast(JoinClause node)
    {
        return new Omni.Ast.CastFunction(node.TextRange)
        {
            Expression = ToOmniExpression(node.Source),
            DataType = ToOmniDataType(node.JoinedTable)
        };
    }

    /// <summary>
    /// Turns an optional statement into an array: null gives an empty array, anything else a
    /// one-element array.
    /// </summary>
    private static Omni.Ast.Statement[] WrapStatement(Omni.Ast.Statement? node)
    {
        return node is null ? [] : [node];
    }

    /// <summary>
    /// Same null-to-empty wrapping, applied to the result of ConvertStatement2.
    /// </summary>
    private Omni.Ast.Statement[] ConvertStatement3(Parser.TSQL.Base.Ast.Statement? node)
    {
        var result = ConvertStatement2(node);
        return result is null ? [] : [result];
    }

    /// <summary>
    /// The input must be an array holding exactly one Omni Block. Null, an empty array, several
    /// statements or any other statement kind throw TranspilationException. The block's range
    /// covers the given nodes, and the statements from TranspileStatements are flattened into it in
    /// order.
    /// </summary>
    private StatementBlock3 BuildBlockStatement(Omni.Ast.Statement[]? node)
    {
        if (node is not [Omni.Ast.Block])
        {
            throw new TranspilationException("Expected single node to unwrap, got something else");
        }

        var result = new StatementBlock3(Parser.Base.Helper.NodesRange(node));
        result.Statements.AddRange(node.SelectMany(TranspileStatements));
        return result;
    }
}
