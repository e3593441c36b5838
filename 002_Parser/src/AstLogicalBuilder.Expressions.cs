/*
 * Converts procedure calls, EXISTS predicates and scalar expressions between the Parser.Omni tree
 * and the Parser.TSQL tree, in both directions. Outgoing calls enter through ToStatements, which
 * turns one specific schema-qualified procedure name into a plain statement list and sends every
 * other call to ConvertProcedureCall. The ExecuteAsWhat marker set there is what ToOmniStatement
 * and ToProcedureCall read to choose the reverse mapping. Expressions come back through
 * ToOmniExpression, which uses the type switch in BuildExpression and then adds time zone and
 * collation suffixes. It recurses for nested suffixes and ODBC operands.
 */
#nullable disable

using System;
using System.Linq;
using Parser.Omni.Ast;

internal partial class AstConverter
{
    /// <summary>
    /// Always returns an array of exactly one statement, except for null input, which gives an
    /// empty array rather than null. The array shape lets ToStatements return either branch
    /// directly. The translated procedure name is stored in Options and the return variable in
    /// Principal, which is where ToProcedureCall reads them back.
    /// </summary>
    internal ExecuteAsStatement[] ConvertProcedureCall(Parser.Omni.Ast.ProcedureCall expression)
    {
        if (expression is null)
        {
            return [];
        }

        var procedureName = ToInternalFullName(expression.ProcedureName);
        var result = new ExecuteAsStatement(expression.TextRange) { Options = procedureName, Principal = ToTsqlIdentifier(expression.ReturnVariable) };
        var dynamicSql = expression.DynamicSql;

        // Dynamic SQL wins over parameters. When it is non-empty, the statement is marked
        // Expression and Parameters is never read. An empty array takes the parameter path
        // instead. ToProcedureCall undoes this by checking the same Expression marker.
        if (dynamicSql is not null && dynamicSql.Length > 0)
        {
            result.SetExecuteAsWhat(Parser.TSQL.Base.ExecuteAsWhat.Expression);
            result.Arguments.AddRange(dynamicSql.Select(WrapExpression));
            return [result];
        }

        // Parameters is enumerated without a null check, so a call with no dynamic SQL must carry
        // a non-null Parameters array.
        result.Arguments.AddRange(expression.Parameters.Select(ToInternalProcedureCallParameter));
        return [result];
    }

    /// <summary>
    /// Null input and null names skip the special case and reach ConvertProcedureCall, which
    /// returns an empty array for null.
    /// </summary>
    internal Parser.TSQL.Base.Ast.Statement[] ToStatements(Parser.Omni.Ast.ProcedureCall expression)
    {
        var procedureName = expression?.ProcedureName;

        // Both the parent name and the object name must match their resolved strings, ignoring
        // case and culture. A null parent Name compares unequal through string.Equals, so such
        // names take the ordinary path.
        if (procedureName is not null
            && string.Equals(procedureName.Parent?.Name, StringResolver.GetString(-322567536), StringComparison.OrdinalIgnoreCase)
            && string.Equals(procedureName.ObjectName, StringResolver.GetString(-322567490), StringComparison.OrdinalIgnoreCase))
        {
            var sqlStatement = new StatementList(expression.TextRange);
            var parameters = expression.Parameters;

            // Only the first parameter is translated, and any further parameters are dropped. If
            // there is no first parameter, it is null, or its expression translates to null, an
            // empty StatementList is still returned. The caller therefore always gets one
            // statement on this path.
            if (parameters is not null && parameters.Length >= 1)
            {
                var sqlParameter = parameters[0];

                if (sqlParameter is not null)
                {
                    var rvalue = TranslateExpression(sqlParameter.Expression);

                    if (rvalue is not null)
                    {
                        sqlStatement.Statements.Add(rvalue);
                    }
                }
            }

            return [sqlStatement];
        }

        return ConvertProcedureCall(expression);
    }

    /// <summary>
    /// Reverse of the outgoing mapping, chosen by the ExecuteAsWhat marker. Caller gives a
    /// session-principal switch back to the caller. Login and User give a switch to a named
    /// principal. Every other marker, including Expression, becomes a procedure call.
    /// </summary>
    internal Parser.Omni.Ast.Statement ToOmniStatement(ExecuteAsStatement expression)
    {
        if (expression is null)
        {
            return null;
        }

        if (expression.GetExecuteAsWhat() == Parser.TSQL.Base.ExecuteAsWhat.Caller)
        {
            return new SetSessionPrincipal(expression.TextRange) { ToCaller = true };
        }

        var executeAsWhat = expression.GetExecuteAsWhat();

        if (executeAsWhat == Parser.TSQL.Base.ExecuteAsWhat.Login || executeAsWhat == Parser.TSQL.Base.ExecuteAsWhat.User)
        {
            // Alias takes priority over Name. When both are null, no principal node is built and
            // the statement falls through to ToProcedureCall below.
            var rvalue = expression.Alias ?? expression.Name;

            if (rvalue is not null)
            {
                return new SetSessionPrincipal(expression.TextRange) { Principal = ToOmniExpression(rvalue) };
            }
        }

        return ToProcedureCall(expression);
    }

    /// <summary>
    /// Options holds the procedure name, matching what ConvertProcedureCall stored there.
    /// </summary>
    internal Parser.Omni.Ast.ProcedureCall ToProcedureCall(ExecuteAsStatement expression)
    {
        if (expression is null)
        {
            return null;
        }

        if (expression.GetExecuteAsWhat() == Parser.TSQL.Base.ExecuteAsWhat.Expression)
        {
            // Arguments are unwrapped, and OfType drops any result that is null or not an Omni
            // expression. DynamicSql can therefore hold fewer items than Arguments. Parameters is
            // set to an empty array, mirroring the dynamic SQL branch of ConvertProcedureCall,
            // which ignored parameters.
            return new Parser.Omni.Ast.ProcedureCall(expression.TextRange) { ProcedureName = ToOmniFullName(expression.Options), Parameters = [], DynamicSql = expression.Arguments.Select(UnwrapExpression).OfType<Parser.Omni.Ast.Expression>().ToArray() };
        }

        // The statement's Principal is carried over as the call's ReturnVariable, and each
        // argument becomes a procedure call parameter.
        return new Parser.Omni.Ast.ProcedureCall(expression.TextRange) { ProcedureName = ToOmniFullName(expression.Options), Parameters = expression.Arguments.Select(ToOmniProcedureCallParameter).ToArray(), ReturnVariable = ToOmniIdentifier(expression.Principal) };
    }

    /// <summary>
    /// Converts only the inner query. ToExistsPredicate reverses it through Inner2, so the two must
    /// keep using the same property.
    /// </summary>
    internal WrappedNode2 ConvertExistsPredicate(ExistsPredicate expression)
    {
        return new WrappedNode2(expression.TextRange) { Inner2 = ToTsqlQueryExpression(expression.Query) };
    }

    internal ExistsPredicate ToExistsPredicate(WrappedNode2 expression)
    {
        return new ExistsPredicate(expression.TextRange) { Query = ToOmniSubquery(expression.Inner2) };
    }

    /// <summary>
    /// Being virtual, a derived converter can replace this mapping. BuildExpression returns null
    /// for null input, so null comes back unchanged with no suffixes.
    /// </summary>
    internal virtual Parser.Omni.Ast.Expression ToOmniExpression(SqlExpression rvalue)
    {
        var base_ = BuildExpression(rvalue);

        if (base_ is not null)
        {
            // Only the last child is used as the time zone, and earlier children are ignored. For
            // example, children [a, b] give AtTimeZone = ToOmniExpression(b). Because that call
            // recurses, b's own children and Inner are applied to b's converted node.
            var timezone = rvalue?.Children;

            if (timezone is not null && timezone.Count > 0)
            {
                var timezoneExpression = timezone[timezone.Count - 1];

                base_.AtTimeZone = ToOmniExpression(timezoneExpression);
            }
        }

        // The collation suffix, like the time zone, is attached only when a base node was
        // produced.
        if (base_ is not null)
        {
            var collationExpression = rvalue?.Inner;

            if (collationExpression is not null)
            {
                base_.Collation = ToOmniIdentifier(collationExpression);
            }
        }

        return base_;
    }

    /// <summary>
    /// C# picks the first case whose pattern matches, so case order decides the result when a node
    /// fits more than one pattern. Unmatched node types throw, so a new node type needs its own
    /// case here before it can be converted.
    /// </summary>
    private Parser.Omni.Ast.Expression BuildExpression(SqlExpression expression)
    {
        Parser.Omni.Ast.Expression result;

        switch (expression)
        {
            case null:
                result = null;
                break;

            case AliasedExpression2 e:
                result = ToOmniAssignment(e);
                break;

            case TernaryExpression e:
                result = ToOmniBetweenExpression(e);
                break;

            case BinaryExpression2 e:
                result = ToOmniBinaryExpression(e);
                break;

            case GenericNode e:
                result = ToOmniBooleanLiteral(e);
                break;

            case IndexDefinition2 e:
                result = ToOmniContainsTableFunction(e);
                break;

            case ContainsPredicate e:
                result = ToOmniContainsFunction(e);
                break;

            case TableOptionsNode3 e:
                result = ToOmniFreeTextTableFunction(e);
                break;

            case FreeTextFunctionNode e:
                result = ToOmniFreeTextFunction(e);
                break;

            case PredicateExpression e:
                result = ToOmniConvertFunction(e);
                break;

            case ChildFiveNode e:
                result = ToOmniCharIndex(e);
                break;

            case WrappedNode2 e:
                result = ToExistsPredicate(e);
                break;

            case FullyQualifiedNameNode e:
                result = ToOmniFullName(e);
                break;

            case TypedPairNode e:
                result = ToOmniCastFunction(e);
                break;

            case ClauseListNode e:
                result = ToOmniChainedMethodCall(e);
                break;

            case NamedNode3 e:
                result = ToOmniHexString(e);
                break;

            case BracketedIdentifier2 e:
                result = ToOmniIdentifier(e);
                break;

            case SimpleName e:
                result = ToOmniIdentifier(e);
                break;

            case NegatableConditionNode e:
                result = ToOmniInPredicate(e);
                break;

            case NumericLiteral e:
                result = ToOmniIntegerLiteral(e);
                break;

            case NotExpression2 e:
                result = ToOmniIsNull(e);
                break;

            case BinaryPredicateNode e:
                result = ToOmniLike(e);
                break;

            case WrapperNode10 e:
                result = ToOmniNot(e);
                break;

            case EmptyTypedNode e:
                result = ToOmniNullExpression(e);
                break;

            case DelegatingExpression e:
                result = ToOmniParenthesizedExpression(e);
                break;

            case QuantifiedComparison e:
                result = ToOmniQuantifiedPredicate(e);
                break;

            case RealLiteral2 e:
                result = ConvertRealLiteralFromBase(e);
                break;

            case NamedLiteral e:
                result = ToOmniMoneyLiteral(e);
                break;

            case ExtendedStatement e:
                result = ToOmniDistinctOver(e);
                break;

            case SingleOperandNode e:
                result = ToOmniGroupingFunction(e);
                break;

            case BinaryTypedNode e:
                result = ToOmniLeft(e);
                break;

            case BinaryOperatorNode e:
                result = ConvertRightFunctionFromBase(e);
                break;

            case ClauseListNode4 e:
                result = ToOmniSearchedCase(e);
                break;

            case CaseExpression2 e:
                result = ToOmniSimpleCase(e);
                break;

            case QuotedStringLiteral e:
                result = ToOmniStringLiteral(e);
                break;

            case QueryExpressionNode e:
                result = ToOmniSubquery(e);
                break;

            case UnaryExpression3 e:
                result = ToOmniUnaryExpression(e);
                break;

            case AliasedNode e:
                result = ConvertRowNumberFunctionFromBase(e);
                break;

            case AstLeafNode e:
                result = ConvertRankFunctionFromBase(e);
                break;

            case PlaceholderNode7 e:
                result = ToOmniDenseRank(e);
                break;

            case WrappedOperandNode e:
                result = ToNtileSetFunction(e);
                break;

            case QueryOptionsNode e:
                result = ConvertFunctionExpression(e);
                break;

            case WrappedExpressionNode e:
                result = ToOmniBuiltInFunction(e);
                break;

            case WrappedNode5 e:
                result = ToOmniUpdateFunction(e);
                break;

            case HeadMiddleTailNode e:
                result = ToOmniParseFunction(e);
                break;

            case ComparisonNode2 e:
                result = ToOmniSetFunctionExpression(e);
                break;

            case SingleChildNode4 e:
                result = ToOmniCumeDist(e);
                break;

            case ChildQuadNode e:
                result = ToLagSetFunction(e);
                break;

            case ColumnDefinitionNode5 e:
                result = ToLastValueSetFunction(e);
                break;

            case ScopedBlock e:
                result = ToLeadSetFunction(e);
                break;

            case ParenthesizedNode2 e:
                result = ToOmniPercentRankFunction(e);
                break;

            case HeadBodyNode e:
                result = ConvertTryCast(e);
                break;

            case TryConvertFunction e:
                result = ConvertSpecificFunction(e);
                break;

            case JoinClause e:
                result = ConvertCast(e);
                break;

            case BinaryConditionNode e:
                result = CreateStringAggFunction(e);
                break;

            case TrimExpressionNode e:
                result = ConvertTrimExpression(e);
                break;

            case PercentileFunction e:
                result = ToOmniPercentileFunction(e);
                break;

            case ExpressionPairNode e:
                result = ToOmniNextValueFor(e);
                break;

            case SubqueryStatement e:
                result = ToOmniPartitionFunction(e);
                break;

            case ParenthesizedNode5 e:
                result = ToOmniIsJson(e);
                break;

            case FlaggedPairNode2 e:
                result = ToOmniIsDistinctFrom(e);
                break;

            // Carries only the source range, because this form has no operands to convert.
            case SimpleNode e:
                result = new DefaultExpression(e.TextRange);
                break;

            // The ODBC cases are tried in order. The kind-specific cases apply only when their
            // needed operand is present. A node that misses them, such as a TimeStamp with a null
            // RightOperand, reaches the generic cases below. Those prefer LeftOperand, otherwise
            // treat RightOperand as a string literal, and throw in default when both are null.
            case OdbcExpressionNode e when e.GetExpressionType() == Parser.TSQL.Base.OdbcExpressionType.Function && e.LeftOperand is not null:
                result = ToOmniExpression(e.LeftOperand);
                break;

            case OdbcExpressionNode e when e.GetExpressionType() == Parser.TSQL.Base.OdbcExpressionType.TimeStamp && e.RightOperand is not null:
                // Uses expression.TextRange, which is the same object as e, so the literal keeps
                // the whole ODBC node's range.
                result = new TimestampLiteral(expression.TextRange) { Literal = ToOmniStringLiteral(e.RightOperand) };
                break;

            case OdbcExpressionNode e when e.GetExpressionType() == Parser.TSQL.Base.OdbcExpressionType.Date && e.RightOperand is not null:
                result = new DateLiteral(expression.TextRange) { Literal = ToOmniStringLiteral(e.RightOperand) };
                break;

            case OdbcExpressionNode e when e.GetExpressionType() == Parser.TSQL.Base.OdbcExpressionType.Time && e.RightOperand is not null:
                {
                    var literal = e.RightOperand;

                    // A time escape becomes a CAST of the string literal to the Time type. The
                    // synthesized data type has an empty text range because no source text stands
                    // behind it.
                    result = new CastFunction(expression.TextRange) { Expression = ToOmniStringLiteral(literal), DataType = new DataTypeDefinition(Parser.Base.TextRange.Empty) { Type = Parser.Base.OmniType.Time } };
                    break;
                }

            case OdbcExpressionNode e when e.LeftOperand is not null:
                result = ToOmniExpression(e.LeftOperand);
                break;

            case OdbcExpressionNode e when e.RightOperand is not null:
                result = ToOmniStringLiteral(e.RightOperand);
                break;

            default:
                // The exception message is the unmatched node's type name followed by a resolved
                // string.
                throw new System.ArgumentOutOfRangeException(expression.GetType().Name + StringResolver.GetString(-322567503));
        }

        return result;
    }
}
