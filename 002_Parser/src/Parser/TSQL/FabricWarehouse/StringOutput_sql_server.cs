/*
 * Rebuilds query text from syntax nodes. Each private Write method takes one node kind and appends
 * its text, in the order it must appear, through inherited helpers such as Keyword,
 * OpenParenthesis, FormatExpression, FormatTableReference and PrintIdentifier. Control runs
 * top-down from WriteQueryExpression into WriteSelectBody, then into the grouping, table-source,
 * pivot and join writers, which call back into WriteTableSource and FormatExpression, so nested
 * nodes are handled by recursion. Keyword text always comes from StringResolver, so one resolved
 * id stands for the same word wherever it reappears. Operator nesting is governed by the two
 * precedence tables and WriteOperandWithPrecedence.
 */
using System;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

namespace Parser.TSQL.FabricWarehouse;

#pragma warning disable CS8602

/// <summary>
/// Fabric Warehouse StringOutput.
/// Compatible with Fabric Warehouse T-SQL.
/// </summary>
public partial class StringOutput : BaseStringOutput
{
    #region Visitor Methods

    /// <summary>
    /// Writes a keyword and a parenthesized argument list: the Selector as type arguments, then
    /// WhenValue, then ElseValue only when it is present, giving two or three arguments. When Inner
    /// is set, a resolved keyword and the Inner identifier follow the closing parenthesis. Without
    /// Inner, nothing follows it.
    /// </summary>
    private void WriteTwoArgumentFunction(PredicateExpression a)
    {
        Keyword(StringResolver.GetString(-322561600));
        OpenParenthesis();
        PrintTypeArguments(a.Selector);
        CommaSpace();
        FormatExpression(a.WhenValue);

        if (a.ElseValue != null)
        {
            CommaSpace();
            FormatExpression(a.ElseValue);
        }

        CloseParenthesis();

        if (a.Inner != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322479418));
            PrintIdentifier(a.Inner);
        }
    }

    /// <summary>
    /// Writes a keyword, then inside parentheses the Key, a resolved keyword and Value as type
    /// arguments. The optional trailing Inner identifier uses the same resolved keyword as
    /// WriteTwoArgumentFunction. WriteParameterDefinition has the same shape and differs only in
    /// its leading keyword.
    /// </summary>
    private void WriteColumnDefinition(TypedPairNode a)
    {
        Keyword(StringResolver.GetString(-322561486));
        OpenParenthesis();
        FormatExpression(a.Key);
        Space();
        KeywordSpace(StringResolver.GetString(-322467819));
        PrintTypeArguments(a.Value);
        CloseParenthesis();

        if (a.Inner != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322479418));
            PrintIdentifier(a.Inner);
        }
    }

    /// <summary>
    /// Mirrors WriteColumnDefinition, with Head as the expression and Body as the type arguments
    /// inside the parentheses.
    /// </summary>
    private void WriteParameterDefinition(HeadBodyNode a)
    {
        Keyword(StringResolver.GetString(-322561569));
        OpenParenthesis();
        FormatExpression(a.Head);
        Space();
        KeywordSpace(StringResolver.GetString(-322467819));
        PrintTypeArguments(a.Body);
        CloseParenthesis();

        if (a.Inner != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322479418));
            PrintIdentifier(a.Inner);
        }
    }

    /// <summary>
    /// Writes its keyword, then inside parentheses Head, a resolved keyword and Middle as type
    /// arguments. The optional suffix after the parenthesis is written with KeywordSpaceBoth, so it
    /// needs no separate Space call.
    /// </summary>
    private void WriteVariableDefinition(HeadMiddleTailNode a)
    {
        Keyword(StringResolver.GetString(-322443282));
        OpenParenthesis();
        FormatExpression(a.Head);
        Space();
        KeywordSpace(StringResolver.GetString(-322467819));
        PrintTypeArguments(a.Middle);
        CloseParenthesis();

        if (a.Tail != null)
        {
            KeywordSpaceBoth(StringResolver.GetString(-322467830));
            PrintIdentifier(a.Inner);
        }
    }

    /// <summary>
    /// Throws for any node that has a trim type of Leading or Trailing. Every
    /// other node is written as a keyword, then inside parentheses the optional TrimCharacters plus
    /// a resolved keyword, then TrimSource. The trim type itself is never written. A node with
    /// characters x and any other type gives keyword(x kw source), and a node without characters
    /// and any other type gives keyword(source).
    /// </summary>
    private void WriteTrimExpression(TrimExpressionNode a)
    {
        // The flag starts as true and the switch narrows it, so the exception below is thrown for
        // Leading or Trailing whether or not characters are present.
        bool isUnsupportedTrim = true;

        if (isUnsupportedTrim)
        {
            TrimType trimType = a.GetTrimType();

            bool isLeadingOrTrailing = trimType switch
            {
                TrimType.Leading => true,
                TrimType.Trailing => true,
                _ => false,
            };
            isUnsupportedTrim = isLeadingOrTrailing;
        }

        if (isUnsupportedTrim)
        {
            throw new TranspilationNotImplementedException(StringResolver.GetString(-322571901), null);
        }

        Keyword(StringResolver.GetString(-322560624));
        OpenParenthesis();

        // Only reached with characters when the trim type is not Leading or Trailing, because
        // those cases were rejected above.
        if (a.TrimCharacters != null)
        {
            FormatExpression(a.TrimCharacters);
            Space();
            Keyword(StringResolver.GetString(-322466470));
            Space();
        }

        FormatExpression(a.TrimSource);

        CloseParenthesis();
    }

    /// <summary>
    /// After its keyword, writes inside parentheses the Source expression, a resolved keyword and
    /// JoinedTable as type arguments. The trailing suffix takes the same form as in
    /// WriteVariableDefinition.
    /// </summary>
    private void WriteNamedTypeClause(JoinClause a)
    {
        Keyword(StringResolver.GetString(-322446995));
        OpenParenthesis();
        FormatExpression(a.Source);
        Space();
        KeywordSpace(StringResolver.GetString(-322467819));
        PrintTypeArguments(a.JoinedTable);
        CloseParenthesis();

        if (a.JoinCondition != null)
        {
            KeywordSpaceBoth(StringResolver.GetString(-322467830));
            PrintIdentifier(a.Inner);
        }
    }

    /// <summary>
    /// Writes up to three comma-separated arguments: First with Third attached after a keyword,
    /// then Second with Fourth attached, then Fifth as a last argument when present. For example,
    /// with only First, Second and Fourth set, the output is keyword(First, Second kw Fourth).
    /// </summary>
    private void WriteSubstringFunction(ChildFiveNode a)
    {
        Keyword(StringResolver.GetString(-322439110));
        OpenParenthesis();
        FormatExpression(a.First);

        if (a.Third != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322479418));
            PrintIdentifier(a.Third);
        }

        CommaSpace();
        FormatExpression(a.Second);

        if (a.Fourth != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322479418));
            PrintIdentifier(a.Fourth);
        }

        if (a.Fifth != null)
        {
            CommaSpace();
            FormatExpression(a.Fifth);
        }

        CloseParenthesis();
    }

    /// <summary>
    /// Writes the operand, a resolved keyword, the negation keyword only when IsNegated is true,
    /// and a closing keyword. The negation keyword is the same resolved id that WriteInPredicate,
    /// WriteBetweenPredicate and WriteLikePredicate write.
    /// </summary>
    private void WriteNullPredicate(NotExpression2 a)
    {
        // A threshold of 41 encloses any operand ranked 40 or lower: comparisons, AND, OR,
        // WrapperNode10 nodes and the other predicate nodes. Bitwise (45), arithmetic (50, 60),
        // UnaryExpression3 (70) and plain operands (200) are written bare. For example, a
        // comparison x = 1 used as this operand is enclosed.
        WriteOperandWithPrecedence(a.Operand, 41);

        Space();
        KeywordSpace(StringResolver.GetString(-322481650));

        if (a.IsNegated())
        {
            KeywordSpace(StringResolver.GetString(-322471111));
        }

        Keyword(StringResolver.GetString(-322465068));
    }

    /// <summary>
    /// The left side goes straight through FormatExpression with no precedence check, unlike the
    /// other predicate writers. Inside the parentheses, a subquery from Operator and a value list
    /// from Operands are each written when set. When both are set, both appear with no separator
    /// between them.
    /// </summary>
    private void WriteInPredicate(NegatableConditionNode a)
    {
        FormatExpression(a.Left);
        Space();

        if (a.IsNegated())
        {
            KeywordSpace(StringResolver.GetString(-322471111));
        }
        
        KeywordSpace(StringResolver.GetString(-322481657));
        OpenParenthesis();

        if (a.Operator != null)
        {
            FormatQuerySpecification(a.Operator);
        }

        // Every operand, the last one included, is followed by ListCommaSpace. That is why
        // TrimToPosition runs once after the loop and before the closing parenthesis. Moving that
        // call into the loop, or dropping it, changes the text of every list.
        if (a.Operands.Any)
        {
            foreach (SqlExpression scalarExpr in a.Operands)
            {
                FormatExpression(scalarExpr);
                ListCommaSpace();
            }
            TrimToPosition();
        }
    
        // Runs on both the subquery path and the list path, so whitespace left by either is
        // handled before the parenthesis closes.
        TrimWhiteSpace();
        CloseParenthesis();
    }

    /// <summary>
    /// Writes Condition, the optional negation keyword, a keyword, ThenBranch, a second keyword and
    /// ElseBranch. All three operands use threshold 41, so a ThenBranch that is an AND expression
    /// (rank 20) is enclosed. The second keyword is the same resolved id that WriteOperatorSymbol
    /// uses for OperatorType.And.
    /// </summary>
    private void WriteBetweenPredicate(TernaryExpression a)
    {
        WriteOperandWithPrecedence(a.Condition, 41);

        Space();

        if (a.GetNegated())
        {
            KeywordSpace(StringResolver.GetString(-322471111));
        }

        KeywordSpace(StringResolver.GetString(-322481359));
        WriteOperandWithPrecedence(a.ThenBranch, 41);
        Space();
        KeywordSpace(StringResolver.GetString(-322467795));
        WriteOperandWithPrecedence(a.ElseBranch, 41);
    }

    /// <summary>
    /// Only the left operand goes through the precedence check. RightOperand and the optional
    /// Escape expression are written directly, with Escape preceded by a keyword written with
    /// KeywordSpaceBoth.
    /// </summary>
    private void WriteLikePredicate(BinaryPredicateNode a)
    {
        WriteOperandWithPrecedence(a.LeftOperand, 41);

        Space();

        if (a.GetIsNegated())
        {
            KeywordSpace(StringResolver.GetString(-322471111));
        }

        KeywordSpace(StringResolver.GetString(-322481604));
        FormatExpression(a.RightOperand);

        if (a.Escape != null)
        {
            KeywordSpaceBoth(StringResolver.GetString(-322572013));
            FormatExpression(a.Escape);
        }
    }

    /// <summary>
    /// Ignores the node's contents and writes one fixed resolved string.
    /// </summary>
    private void WriteDefaultLiteral(SimpleNode a)
    {
        Out(StringResolver.GetString(-322476199));
    }

    /// <summary>
    /// Also ignores the node and writes one fixed resolved string.
    /// </summary>
    private void WriteStarLiteral(EmptyTypedNode a)
    {
        Out(StringResolver.GetString(-322465068));
    }

    /// <summary>
    /// Writes the optional Operand, then a keyword chosen by comparison type, then the Subquery in
    /// parentheses. Only All and Some have a case; any other value throws
    /// ArgumentOutOfRangeException, so a new type needs a case here.
    /// </summary>
    private void WriteQuantifiedComparison(QuantifiedComparison a)
    {
        if (a.Operand != null)
        {
            FormatExpression(a.Operand);
        }

        switch (a.GetComparisonType())
        {
            case QuantifiedComparisonType.All:
                KeywordSpaceBoth(StringResolver.GetString(-322510090));
                break;
            case QuantifiedComparisonType.Some:
                KeywordSpaceBoth(StringResolver.GetString(-322481613));
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }

        OpenParenthesis();
        FormatExpression(a.Subquery);
        CloseParenthesis();
    }

    /// <summary>
    /// Also called by WriteQueryExpression for a parenthesized query's trailing part and by
    /// WriteUserDefinedFunctionSource for a function source. When GetIsDeferred is true, the
    /// optional Value identifier and a fixed resolved string come first. Next comes the Name, then
    /// the Options, written either in pairs or, by default, through PrintCommaSeparatedList with
    /// WriteWhenClause.
    /// </summary>
    private void WriteCaseExpression(QueryOptionsNode a)
    {
        if (a.GetIsDeferred())
        {
            if (a.Value != null)
            {
                PrintIdentifier(a.Value);
            }

            Out(StringResolver.GetString(-322508489));
        }

        WriteOptionalOperand(a);

        // The pair form applies only when the last part of Name equals one resolved name under
        // EqualsSimple. A missing Name or object name yields false instead of throwing.
        bool isMatchingFunction = (a.Name?.GetObjectName4()?.EqualsSimple(StringResolver.GetString(-322548047)) ?? false);

        // The count must be even and at least 2 so that Options[i + 1] always exists. With four
        // options the output is ( o0 s1 o1 s2 o2 s1 o3 ): s2 goes before every pair after the
        // first, and s1 goes inside each pair. With three options, or a different name, the
        // default comma list below is used instead.
        if (isMatchingFunction && a.Options.Count >= 2 && (a.Options.Count % 2) == 0)
        {
            OpenParenthesis();

            for (int i = 0; i < a.Options.Count; i += 2)
            {
                if (i > 0)
                {
                    Out(StringResolver.GetString(-322508515));
                    Space();
                }

                WriteWhenClause(a.Options[i]);
                Out(StringResolver.GetString(-322521102));
                Space();
                WriteWhenClause(a.Options[i + 1]);
            }

            CloseParenthesis();
            return;
        }

        // Default processing
        PrintCommaSeparatedList(a.Options, WriteWhenClause, true);
    }

    /// <summary>
    /// Writes a keyword before the operand only when IsNegated is true. It is the same resolved id
    /// that WriteSelectBody writes when IsDistinct is true.
    /// </summary>
    private void WriteWhenClause(WrappedNode6 a)
    {
        if (a.IsNegated())
        {
            KeywordSpace(StringResolver.GetString(-322481191));
        }
        FormatExpression(a.Operand);
    }

    /// <summary>
    /// Writes keyword(Operand). When a Body is present, a space and the Body follow through
    /// FormatWindowSpecification.
    /// </summary>
    private void WriteParenthesizedExpression(WrappedOperandNode a)
    {
        Keyword(StringResolver.GetString(-322438034));
        OpenParenthesis();
        FormatExpression(a.Operand);
        CloseParenthesis();

        if (a.Body != null)
        {
            Space();
            FormatWindowSpecification(a.Body);
        }
    }

    /// <summary>
    /// Writes keyword(Source as type arguments, Left) and adds Right as a third argument only when
    /// it is set.
    /// </summary>
    private void WriteCoalesceExpression(TryConvertFunction a)
    {
        Keyword(StringResolver.GetString(-322567173));
        OpenParenthesis();
        PrintTypeArguments(a.Source);
        CommaSpace();
        FormatExpression(a.Left);

        if (a.Right != null)
        {
            CommaSpace();
            FormatExpression(a.Right);
        }

        CloseParenthesis();
    }

    /// <summary>
    /// Writes nothing when Name is null, so callers can invoke it unconditionally.
    /// </summary>
    private void WriteOptionalOperand(QueryOptionsNode a)
    {
        if (a.Name != null)
        {
            FormatTableReference(a.Name);
        }
    }

    #endregion

    #region Operator Precedence

    /// <summary>
    /// Ranks binary operators from loosest to tightest: OR 10, AND 20, comparisons 40, bitwise 45,
    /// additive 50, multiplicative 60. Operators without their own entry, such as NotGreaterThan,
    /// NotLessThan and the old-style join operators, fall to 40 like comparisons.
    /// </summary>
    private static int GetOperatorPrecedence(OperatorType operatorType) => operatorType switch
    {
        OperatorType.Or => 10,
        OperatorType.And => 20,
        OperatorType.Equality or OperatorType.GreaterThan or OperatorType.GreaterThanOrEqual or OperatorType.Inequality or OperatorType.LessThan or OperatorType.LessThanOrEqual => 40,
        OperatorType.BitwiseAnd or OperatorType.BitwiseOr or OperatorType.BitwiseXor => 45,
        OperatorType.Addition or OperatorType.Subtraction => 50,
        OperatorType.Division or OperatorType.Modulo or OperatorType.Multiplication => 60,
        _ => 40
    };

    /// <summary>
    /// Ranks any expression for enclosing. Binary expressions take their operator's rank, and
    /// WrapperNode10 nodes rank 30. The node types written by WriteBetweenPredicate,
    /// WriteInPredicate, WriteLikePredicate and WriteNullPredicate rank 40, and UnaryExpression3
    /// ranks 70. Everything else ranks 200, so literals, columns and function calls are never
    /// enclosed.
    /// </summary>
    private static int GetExpressionPrecedence(SqlExpression scalarExpression) => scalarExpression switch
    {
        BinaryExpression2 binaryExpression => GetOperatorPrecedence(binaryExpression.GetOperatorType()),
        WrapperNode10 => 30,
        TernaryExpression or NegatableConditionNode or BinaryPredicateNode or NotExpression2 => 40,
        UnaryExpression3 => 70,
        _ => 200
    };

    /// <summary>
    /// Encloses the expression between two resolved strings only when its rank is strictly below
    /// parentPrecedence; an equal rank is written bare. A null expression skips the rank lookup and
    /// goes straight to FormatExpression.
    /// </summary>
    internal void WriteOperandWithPrecedence(SqlExpression expression, int parentPrecedence)
    {
        if (expression != null && GetExpressionPrecedence(expression) < parentPrecedence)
        {
            Out(StringResolver.GetString(-322502792));
            FormatExpression(expression);
            Out(StringResolver.GetString(-322502800));
        }
        else
        {
            FormatExpression(expression);
        }
    }

    /// <summary>
    /// The left operand is checked against the operator's own rank and the right operand against
    /// rank + 1, which keeps left-to-right grouping. In (a - b) - c the left child ranks 50, which
    /// is not below 50, so it is written bare. In a - (b - c) the right child ranks 50, which is
    /// below 51, so it is enclosed. In a * (b + c) the right child's 50 is below 61, so it is also
    /// enclosed.
    /// </summary>
    private void WriteBinaryExpression(BinaryExpression2 a)
    {
        int currentPrecedence = GetOperatorPrecedence(a.GetOperatorType());

        WriteOperandWithPrecedence(a.Left, currentPrecedence);
        Space();
        WriteOperatorSymbol(a.GetOperatorType());
        Space();
        WriteOperandWithPrecedence(a.Right, currentPrecedence + 1);
    }

    /// <summary>
    /// Maps every OperatorType to its resolved symbol or keyword. A value without a case throws
    /// ArgumentOutOfRangeException with the value in its message, so a new operator needs an entry
    /// here and in GetOperatorPrecedence.
    /// </summary>
    private void WriteOperatorSymbol(OperatorType a)
    {
        switch (a)
        {
            case OperatorType.Addition: Out(StringResolver.GetString(-322481464)); break;
            case OperatorType.Subtraction: Out(StringResolver.GetString(-322512227)); break;
            case OperatorType.Multiplication: Out(StringResolver.GetString(-322505900)); break;
            case OperatorType.Division: Out(StringResolver.GetString(-322509685)); break;
            case OperatorType.Equality: Out(StringResolver.GetString(-322463881)); break;
            case OperatorType.Inequality: Out(StringResolver.GetString(-322481626)); break;
            case OperatorType.GreaterThan: Out(StringResolver.GetString(-322481569)); break;
            case OperatorType.LessThan: Out(StringResolver.GetString(-322481577)); break;
            case OperatorType.GreaterThanOrEqual: Out(StringResolver.GetString(-322481585)); break;
            case OperatorType.LessThanOrEqual: Out(StringResolver.GetString(-322481596)); break;
            case OperatorType.And: Out(StringResolver.GetString(-322467795)); break;
            case OperatorType.Or: Out(StringResolver.GetString(-322481539)); break;
            case OperatorType.Modulo: Out(StringResolver.GetString(-322481550)); break;
            case OperatorType.BitwiseAnd: Out(StringResolver.GetString(-322505892)); break;
            case OperatorType.BitwiseOr: Out(StringResolver.GetString(-322441907)); break;
            case OperatorType.BitwiseXor: Out(StringResolver.GetString(-322481558)); break;
            case OperatorType.NotGreaterThan: Out(StringResolver.GetString(-322572028)); break;
            case OperatorType.NotLessThan: Out(StringResolver.GetString(-322571971)); break;
            case OperatorType.OldStyleLeftJoin: Out(StringResolver.GetString(-322481566)); break;
            case OperatorType.OldStyleRightJoin: Out(StringResolver.GetString(-322480741)); break;
            default: throw new ArgumentOutOfRangeException(StringResolver.GetString(-322518241), $"{StringResolver.GetString(-322571982)}{a}{StringResolver.GetString(-322571944)}");
        }
    }
    #endregion
    #region Visitor Methods

    /// <summary>
    /// Writes one of three heads: a nested query expression in parentheses (recursing into this
    /// method), a select body, or a single keyword when neither is present. Any set-operation
    /// clauses follow, each written as a newline, the operator from WriteSetOperator, another
    /// newline and the right-hand query specification.
    /// </summary>
    private void WriteQueryExpression(QueryExpression2 a)
    {
        if (a.Inner4 != null)
        {
            OpenParenthesis();
            WriteQueryExpression(a.Inner4);
            CloseParenthesis();

            // OrderBy is written only in the parenthesized form. It is joined to the closing
            // parenthesis by a dot and rendered through WriteCaseExpression.
            if (a.OrderBy != null)
            {
                PrintDot();
                WriteCaseExpression(a.OrderBy);
            }
        }
        else if (a.Query != null)
        {
            WriteSelectBody(a.Query);
        }
        else
        {
            KeywordSpace(StringResolver.GetString(-322480752));
        }

        // Clauses are chained in list order with no added grouping, so a head with two clauses
        // gives head, op1, q1, op2, q2.
        if (a.Clauses.Any)
        {
            foreach (JoinClause2 x in a.Clauses)
            {
                NewLine();
                WriteSetOperator(x.GetJoinType());
                NewLine();
                FormatQuerySpecification(x.Source);
            }
        }
    }

    /// <summary>
    /// Writes a keyword, then the options as one list. Each option is either a query hint taken
    /// from SecondChild, or a label written as keyword = literal from FirstChild. Any other option
    /// type throws.
    /// </summary>
    private void WriteOptionClause(OptionClause a)
    {
        KeywordSpace(StringResolver.GetString(-322466602));
        
        PrintCommaSeparatedList(a.Options, b =>
        {
            switch (b.GetOptionType())
            {
                case QueryOptionType.Hint:
                    WriteQueryHint(b.SecondChild);
                    break;
                case QueryOptionType.Label:
                    Keyword(StringResolver.GetString(-322480706));
                    Eq();
                    FormatIdentifierLiteral(b.FirstChild);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }, true);
    }

    /// <summary>
    /// Picks the keyword by hint type, and each hint reads its argument from its own member.
    /// MaxRecursion, MaxDop and Fast use Top (set from Omni) or else the parsed Budget, Rows and Cost;
    /// the grant-percent hints use Offset and Limit after an equals sign; QueryTraceOn uses Fetch; UsePlan uses Target; UseHint uses SelectItems. An unlisted
    /// type throws.
    /// </summary>
    private void WriteQueryHint(QueryOptionsNode2 a)
    {
        switch (a.GetHintType())
        {
            case QueryHintType.MaxRecursion:
                KeywordSpace(StringResolver.GetString(-322480718));
                FormatExpression(a.Top ?? a.Budget);
                break;
            case QueryHintType.Recompile:
                Keyword(StringResolver.GetString(-322479725));
                break;
            case QueryHintType.MaxDop:
                KeywordSpace(StringResolver.GetString(-322467577));
                FormatExpression(a.Top ?? a.Rows);
                break;
            case QueryHintType.HashGroup:
                Keyword(StringResolver.GetString(-322480735));
                break;
            case QueryHintType.HashJoin:
                Keyword(StringResolver.GetString(-322480690));
                break;
            case QueryHintType.HashUnion:
                Keyword(StringResolver.GetString(-322480642));
                break;
            case QueryHintType.Fast:
                KeywordSpace(StringResolver.GetString(-322480657));
                FormatExpression(a.Top ?? a.Cost);
                break;
            case QueryHintType.MergeJoin:
                Keyword(StringResolver.GetString(-322480670));
                break;
            case QueryHintType.MergeUnion:
                Keyword(StringResolver.GetString(-322480877));
                break;
            case QueryHintType.OrderGroup:
                Keyword(StringResolver.GetString(-322480895));
                break;
            case QueryHintType.LoopJoin:
                Keyword(StringResolver.GetString(-322480849));
                break;
            case QueryHintType.ForceOrder:
                Keyword(StringResolver.GetString(-322480801));
                break;
            case QueryHintType.KeepPlan:
                Keyword(StringResolver.GetString(-322480819));
                break;
            // After the keyword, writes either one resolved keyword for OptimizeForType.Unknown or
            // the Hints list through WriteOptimizeForVariable. Any other optimize type throws.
            case QueryHintType.Optimize:
                KeywordSpace(StringResolver.GetString(-322480771));

                switch (a.GetOptimizeType())
                {
                    case OptimizeForType.Unknown:
                        Keyword(StringResolver.GetString(-322480792));
                        break;
                    case OptimizeForType.Variables:
                        PrintCommaSeparatedList(a.Hints, WriteOptimizeForVariable, true);
                        break;
                    default:
                        throw new ArgumentOutOfRangeException();
                }
                break;
            case QueryHintType.ConcatUnion:
                Keyword(StringResolver.GetString(-322480998));
                break;
            case QueryHintType.DisableExternalPushdown:
                Keyword(StringResolver.GetString(-322481015));
                break;
            case QueryHintType.DisableOptimizedPlanForcing:
                Keyword(StringResolver.GetString(-322480984));
                break;
            case QueryHintType.DisableScaleoutExecution:
                Keyword(StringResolver.GetString(-322480955));
                break;
            case QueryHintType.ExpandViews:
                Keyword(StringResolver.GetString(-322480923));
                break;
            case QueryHintType.ForceExternalPushdown:
                Keyword(StringResolver.GetString(-322481136));
                break;
            case QueryHintType.ForceScaleoutExecution:
                Keyword(StringResolver.GetString(-322481099));
                break;
            case QueryHintType.IgnoreNonclusteredColumnStoreIndex:
                Keyword(StringResolver.GetString(-322481065));
                break;
            case QueryHintType.KeepFixedPlan:
                Keyword(StringResolver.GetString(-322481045));
                break;
            case QueryHintType.MaxGrantPercent:
                Keyword(StringResolver.GetString(-322480236));
                Eq();
                FormatExpression(a.Offset);
                break;
            case QueryHintType.MinGrantPercent:
                Keyword(StringResolver.GetString(-322480195));
                Eq();
                FormatExpression(a.Limit);
                break;
            case QueryHintType.NoPerformanceSpool:
                Keyword(StringResolver.GetString(-322480222));
                break;
            case QueryHintType.ParameterizationForced:
                Keyword(StringResolver.GetString(-322480183));
                break;
            case QueryHintType.ParameterizationSimple:
                Keyword(StringResolver.GetString(-322480149));
                break;
            case QueryHintType.QueryTraceOn:
                KeywordSpace(StringResolver.GetString(-322480371));
                FormatExpression(a.Fetch);
                break;
            case QueryHintType.RobustPlan:
                Keyword(StringResolver.GetString(-322480327));
                break;
            // Writes keyword(qualifier, hints): the Qualifier as a table reference, then the
            // Arguments through PrintTableHint.
            case QueryHintType.TableHint:
                Keyword(StringResolver.GetString(-322480345));
                OpenParenthesis();
                FormatTableReference(a.Qualifier);
                CommaSpace();
                PrintCommaSeparatedList(a.Arguments, PrintTableHint, false);
                CloseParenthesis();
                break;
            case QueryHintType.UseHint:
                Keyword(StringResolver.GetString(-322480300));
                PrintCommaSeparatedList(a.SelectItems, FormatIdentifierLiteral, true);
                break;
            case QueryHintType.UsePlan:
                KeywordSpace(StringResolver.GetString(-322480313));
                FormatIdentifierLiteral(a.Target);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Writes the variable name, then = value when Right is set. When Right is not set, it writes
    /// the same keyword as OptimizeForType.Unknown, with a space before it.
    /// </summary>
    private void WriteOptimizeForVariable(AssignmentNode6 a)
    {
        PrintIdentifier(a.Left);
        
        if (a.Right != null)
        {
            Eq();
            FormatExpression(a.Right);
        }
        else
        {
            KeywordSpaceBefore(StringResolver.GetString(-322480792));
        }
    }

    /// <summary>
    /// Covers only Union, UnionAll, Except and Intersect; any other value throws with a resolved
    /// message.
    /// </summary>
    private void WriteSetOperator(QueryJoinType a)
    {
        switch (a)
        {
            case QueryJoinType.Union:
                KeywordSpace(StringResolver.GetString(-322480266));
                break;
            case QueryJoinType.UnionAll:
                KeywordSpace(StringResolver.GetString(-322480278));
                break;
            case QueryJoinType.Except:
                KeywordSpace(StringResolver.GetString(-322480486));
                break;
            case QueryJoinType.Intersect:
                KeywordSpace(StringResolver.GetString(-322480497));
                break;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322571922));
        }
    }

    /// <summary>
    /// Writes the parts in a fixed order. First come a leading keyword, the keyword written when
    /// IsDistinct is true, the FromClause member through PrintTableHintClause, and the indented
    /// element list. Then the WhereClause, GroupByClause, HavingClause, OrderByClause and
    /// ComputeClause members follow, each through its own writer. Each later part is skipped when
    /// its member is null.
    /// </summary>
    private void WriteSelectBody(QuerySpecification a)
    {
        KeywordSpace(StringResolver.GetString(-322471510));

        if (a.IsDistinct())
        {
            KeywordSpace(StringResolver.GetString(-322481191));
        }

        if (a.FromClause != null)
        {
            PrintTableHintClause(a.FromClause);
        }

        IndentIn();
        // Elements come from the Nodes of SelectClause. When SelectClause or that list is
        // null, the same resolved string used for OperatorType.Multiplication is written in place
        // of the list.
        OwnedList<AssignmentNode2>? selectElements = a.SelectClause?.Nodes;

        if (selectElements != null)
        {
            PrintCommaNewLineSeparatedList(selectElements, FormatColumnDefinition, false);
        }
        else
        {
            Keyword(StringResolver.GetString(-322505900));
        }

        IndentOut();

        // The WhereClause member is written through FormatTableReference, after a keyword on a new
        // line.
        if (a.WhereClause != null)
        {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322467810));
            FormatTableReference(a.WhereClause);
        }

        // GroupByClause is rendered by WriteTableSourceList, HavingClause by PrintIntoClause and
        // OrderByClause by WriteGroupByClause. WriteGroupByClause starts its own new line, so no
        // NewLine precedes that call.
        if (a.GroupByClause != null)
        {
            NewLine();
            WriteTableSourceList(a.GroupByClause);
        }

        if (a.HavingClause != null)
        {
            NewLine();
            PrintIntoClause(a.HavingClause);
        }

        if (a.OrderByClause != null)
        {
            WriteGroupByClause(a.OrderByClause);
        }

        // ComputeClause is written last, on a new line, as a keyword followed by an expression.
        if (a.ComputeClause != null)
        {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322480462));
            FormatExpression(a.ComputeClause);
        }
    }

    /// <summary>
    /// Writes a new line and a keyword, then either grouping sets or a non-ANSI item list; any
    /// other clause type throws. In the grouping-sets case, the sets come from the node's
    /// HavingClause member.
    /// </summary>
    private void WriteGroupByClause(GroupByClause2 a)
    {
        NewLine();
        KeywordSpace(StringResolver.GetString(-322480473));

        switch (a.GetClauseType())
        {
            case GroupByClauseType.GroupingSets:
                WriteGroupingSetsClause(a.HavingClause);
                break;
            // The keyword written when GetAll is true is the same resolved id as
            // QuantifiedComparisonType.All. Items go on an indented new line, each followed by
            // ListCommaSpace, with TrimToRememberedPosition after the loop.
            case GroupByClauseType.NonAnsi:
                if (a.GetAll())
                {
                    KeywordSpace(StringResolver.GetString(-322510090));
                }
                IndentIn();
                NewLine();

                if (a.Items.Count != 0)
                {
                    foreach (GroupByItem cmd in a.Items)
                    {
                        WriteGroupingItem(cmd);
                        ListCommaSpace();
                    }
                    TrimToRememberedPosition();
                }

                // A with-option adds a keyword and then one keyword for Cube or Rollup. Any value
                // other than Invalid (none), Cube or Rollup throws.
                if (a.GetWithOption() != GroupByWith.Invalid)
                {
                    Space();
                    KeywordSpace(StringResolver.GetString(-322467341));

                    switch (a.GetWithOption())
                    {
                        case GroupByWith.Cube:
                            KeywordSpace(StringResolver.GetString(-322480426));
                            break;
                        case GroupByWith.Rollup:
                            KeywordSpace(StringResolver.GetString(-322480435));
                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                }

                IndentOut();
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Checks members in a fixed priority and writes only the first one set: Order, then Filter,
    /// then Expression. A node with none of them writes nothing. For Order, a true flag writes the
    /// GroupByWith.Rollup keyword and a false flag the Cube keyword, followed by the items in
    /// parentheses.
    /// </summary>
    private void WriteGroupingItem(GroupByItem a)
    {
        FlaggedChildListNode? order = a.Order;

        if (order != null)
        {
            Keyword(order.GetFlag() ? StringResolver.GetString(-322480435) : StringResolver.GetString(-322480426));
            OpenParenthesis();
            PrintCommaSeparatedList(order.Items, FormatExpression, false);
            CloseParenthesis();
            return;
        }

        // Writes the keyword that WriteGroupingSetsClause opens with, followed by an empty pair of
        // parentheses. The Filter's own contents are not written.
        if (a.Filter != null)
        {
            KeywordSpace(StringResolver.GetString(-322480386));
            OpenParenthesis();
            CloseParenthesis();
            return;
        }

        if (a.Expression != null)
        {
            FormatExpression(a.Expression);
        }
    }

    /// <summary>
    /// Writes keyword and an opening parenthesis with an indented block, then every set followed by
    /// CommaSpace, then TrimToRememberedPosition. The trim comes before CloseIndentedBlock, so it
    /// acts on the text after the last set.
    /// </summary>
    private void WriteGroupingSetsClause(OptionListNode a)
    {
        KeywordSpace(StringResolver.GetString(-322480386));
        OpenParenthesis();
        OpenIndentedBlock();

        foreach (GroupingSetsList item in a.Items)
        {
            WriteGroupingSetItem(item);
            CommaSpace();
        }

        TrimToRememberedPosition();
        CloseIndentedBlock();
        CloseParenthesis();
    }

    /// <summary>
    /// Writes each item's members followed by PrintLineBreakWithIndent, so the items of one set go
    /// on separate lines. TrimToRememberedPosition runs after the last one.
    /// </summary>
    private void WriteGroupingSetItem(GroupingSetsList a)
    {
        foreach (GroupingSetItem x in a.Items)
        {
            WriteGroupingSetMembers(x);
            PrintLineBreakWithIndent();
        }

        TrimToRememberedPosition();
    }

    private void WriteGroupingSetMembers(GroupingSetItem a)
    {
        PrintCommaSeparatedList(a.Members, FormatExpression, true);
    }

    /// <summary>
    /// Writes a keyword, then on an indented new line every table source followed by
    /// ListCommaSpace, with a trim after the loop. WriteSelectBody uses it for its GroupByClause
    /// member.
    /// </summary>
    private void WriteTableSourceList(TableSourceList a)
    {
        KeywordSpace(StringResolver.GetString(-322466470));
        IndentIn();
        NewLine();

        foreach (TableSourceNode tableSource in a.TableSources)
        {
            WriteTableSource(tableSource);
            ListCommaSpace();
        }

        TrimToRememberedPosition();
        IndentOut();
    }

    /// <summary>
    /// Writes the source table, then on a new line a keyword and the aggregate block. When
    /// Condition is set, its identifier follows another keyword.
    /// </summary>
    private void WritePivotClause(ThreePartNode2 a)
    {
        WriteTableSource(a.Source);
        NewLine();
        KeywordSpace(StringResolver.GetString(-322480406));
        WritePivotAggregate(a.Target);

        if (a.Condition != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintIdentifier(a.Condition);
        }
    }

    /// <summary>
    /// Inside an indented, parenthesized block, writes Primary, a keyword, the Name reference, the
    /// keyword also written by WriteInPredicate, and the Items identifier list.
    /// </summary>
    private void WritePivotAggregate(WithClauseNode a)
    {
        OpenParenthesis();
        OpenIndentedBlock();
        FormatExpression(a.Primary);
        KeywordSpaceBoth(StringResolver.GetString(-322467031));
        FormatTableReference(a.Name);
        KeywordSpaceBoth(StringResolver.GetString(-322481657));

        PrintCommaSeparatedList(a.Items, PrintIdentifier, true);
        CloseIndentedBlock();
        CloseParenthesis();
    }

    /// <summary>
    /// Writes the source table, a keyword on a new line and the value block. TrimLastTab runs after
    /// the block and before the optional Third identifier and its keyword.
    /// </summary>
    private void WriteUnpivotClause(UnpivotClause2 a)
    {
        WriteTableSource(a.First);
        NewLine();
        KeywordSpace(StringResolver.GetString(-322480610));
        OpenIndentedBlock();
        WriteUnpivotValues(a.Second);
        TrimLastTab();

        if (a.Third != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintIdentifier(a.Third);
        }
    }

    /// <summary>
    /// Header and Footer are written only when present, but the two keywords between the parts are
    /// always written, so a node missing either still yields both keywords. Entries are written as
    /// a list when there is at least one; a null or empty list writes a fixed resolved string
    /// instead.
    /// </summary>
    private void WriteUnpivotValues(BlockNode a)
    {
        OpenParenthesis();
        SimpleName? valueColumn = a.Header;
        if (valueColumn != null)
        {
            PrintIdentifier(valueColumn);
        }
        KeywordSpaceBoth(StringResolver.GetString(-322467031));

        FullyQualifiedNameNode? pivotColumn = a.Footer;
        if (pivotColumn != null)
        {
            FormatTableReference(pivotColumn);
        }
        KeywordSpaceBoth(StringResolver.GetString(-322481657));
        OpenIndentedBlock();

        OwnedList<FullyQualifiedNameNode>? sourceColumns = a.Entries;
        if (sourceColumns != null && sourceColumns.Count > 0)
        {
            PrintCommaSeparatedList(sourceColumns, FormatTableReference, true);
        }
        else
        {
            Out(StringResolver.GetString(-322571931));
        }

        CloseIndentedBlock();
        CloseParenthesis();
    }

    /// <summary>
    /// Dispatches on the source type, and each case reads a different member of the node: for
    /// example, Pivot reads HintClause and Variable reads WhereClause. A node's source type and its
    /// filled member must therefore agree. The JoinedTable, Pivot and Unpivot paths recurse back
    /// here for inner sources, and an unknown type throws.
    /// </summary>
    private void WriteTableSource(TableSourceNode a)
    {
        switch (a.GetSourceType())
        {
            case TableSourceType.TableNameAlias:
                PrintTableHintClause(a.TableReference);
                break;
            case TableSourceType.FullTextSearchFunction:
                WriteFullTextSearchFunction(a.JoinHints);
                break;
            case TableSourceType.UserDefinedFunction:
                WriteUserDefinedFunctionSource(a.PivotClause);
                break;
            case TableSourceType.OpenXml:
                FormatRankingFunction(a.UnpivotClause);
                break;
            case TableSourceType.DerivedTable:
                FormatDerivedTable(a.SampleClause);
                break;
            case TableSourceType.JoinedTable:
                WriteJoinedTable(a.JoinedTable);
                break;
            case TableSourceType.Pivot:
                WritePivotClause(a.HintClause);
                break;
            case TableSourceType.Unpivot:
                WriteUnpivotClause(a.ForClause);
                break;
            case TableSourceType.Variable:
                WriteVariableSource(a.WhereClause);
                break;
            case TableSourceType.VariableFunctionCall:
                WriteVariableFunctionCall(a.WithClause);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Only ContainsTable and FreeTextTable are accepted. Any other value throws
    /// SwitchExpressionException carrying that value.
    /// </summary>
    private void WriteFullTextSearchFunction(FullTextSearchNode a)
    {
        switch (a.GetFunctionType())
        {
            case FullTextSearchFunctionType.ContainsTable:
                Keyword(StringResolver.GetString(-322467677));
                break;
            case FullTextSearchFunctionType.FreeTextTable:
                Keyword(StringResolver.GetString(-322467586));
                break;
            default:
                throw new SwitchExpressionException(a.GetFunctionType());
        }

        // Arguments appear in this order: Language as a table reference, the column list,
        // SearchKey, then SearchValue after a keyword, then Options. SearchValue and Options are
        // each written only when set.
        OpenParenthesis();
        FormatTableReference(a.Language);
        CommaSpace();

        // The third argument is true only for two or more columns, so a single column and several
        // columns are written differently.
        PrintCommaSeparatedList(a.Columns, FormatTableReference, a.Columns.Count > 1);
        CommaSpace();
        FormatExpression(a.SearchKey);

        if (a.SearchValue != null)
        {
            CommaSpace();
            KeywordSpace(StringResolver.GetString(-322467633));
            FormatExpression(a.SearchValue);
        }

        if (a.Options != null)
        {
            CommaSpace();
            FormatExpression(a.Options);
        }

        CloseParenthesis();
    }

    /// <summary>
    /// Writes LeftOperand, then RightOperand after a space only when it is set.
    /// </summary>
    private void WriteVariableSource(BinaryOperandNode a)
    {
        PrintIdentifier(a.LeftOperand);

        if (a.RightOperand != null)
        {
            Space();
            PrintIdentifier(a.RightOperand);
        }
    }

    /// <summary>
    /// Writes the call through WriteCaseExpression, then the First identifier after a keyword.
    /// Second is written in parentheses only when First is also set, so Second on its own is
    /// dropped.
    /// </summary>
    private void WriteUserDefinedFunctionSource(TripleOperandNode a)
    {
        WriteCaseExpression(a.Target);

        if (a.First != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintIdentifier(a.First);

            if (a.Second != null)
            {
                OpenParenthesis();
                PrintIdentifier(a.Second);
                CloseParenthesis();
            }
        }
    }

    /// <summary>
    /// Writes Primary.Secondary and the ColumnItems list. ConstraintItems are written only when
    /// Tertiary is set and the list has entries.
    /// </summary>
    private void WriteVariableFunctionCall(ColumnSetNode a)
    {
        PrintIdentifier(a.Primary);
        PrintDot();
        PrintIdentifier(a.Secondary);

        PrintCommaSeparatedList(a.ColumnItems, FormatExpression, true);

        if (a.Tertiary != null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintIdentifier(a.Tertiary);

            if (a.ConstraintItems.Any)
            {
                PrintCommaSeparatedList(a.ConstraintItems, PrintIdentifier, true);
            }
        }
    }

    /// <summary>
    /// Writes Left, the join keywords, Right and, when Target is set, a keyword and the Target
    /// expression. Left and Right go back through WriteTableSource, so chained joins nest by
    /// recursion: (t1 join t2) join t3 comes out as t1, join, t2, join, t3 on successive lines.
    /// </summary>
    private void WriteJoinedTable(ContextMergeNode a)
    {
        WriteTableSource(a.Left);

        TableJoinNode2 joinNode = a.Modifier;

        // InnerJoin, the three outer joins and CrossJoin write a keyword, the join hint and a
        // shared second keyword. CrossApply and OuterApply write only their keyword, so their hint
        // type is never written. Any other type throws.
        switch (joinNode.GetJoinType())
        {
            case TableJoinType.InnerJoin:
                NewLine();
                KeywordSpace(StringResolver.GetString(-322480577));
                PrintTableJoinHint(joinNode.GetJoinHintType());
                KeywordSpace(StringResolver.GetString(-322480589));
                break;
            case TableJoinType.LeftOuterJoin:
                NewLine();
                KeywordSpace(StringResolver.GetString(-322439062));
                PrintTableJoinHint(joinNode.GetJoinHintType());
                KeywordSpace(StringResolver.GetString(-322480589));
                break;
            case TableJoinType.RightOuterJoin:
                NewLine();
                KeywordSpace(StringResolver.GetString(-322439126));
                PrintTableJoinHint(joinNode.GetJoinHintType());
                KeywordSpace(StringResolver.GetString(-322480589));
                break;
            case TableJoinType.FullOuterJoin:
                NewLine();
                KeywordSpace(StringResolver.GetString(-322480602));
                PrintTableJoinHint(joinNode.GetJoinHintType());
                KeywordSpace(StringResolver.GetString(-322480589));
                break;
            case TableJoinType.CrossApply:
                NewLine();
                KeywordSpace(StringResolver.GetString(-322480547));
                break;
            case TableJoinType.OuterApply:
                NewLine();
                KeywordSpace(StringResolver.GetString(-322480565));
                break;
            case TableJoinType.CrossJoin:
                NewLine();
                KeywordSpace(StringResolver.GetString(-322480519));
                PrintTableJoinHint(joinNode.GetJoinHintType());
                KeywordSpace(StringResolver.GetString(-322480589));
                break;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322572134));
        }

        WriteTableSource(a.Right);

        if (a.Target != null)
        {
            KeywordSpaceBoth(StringResolver.GetString(-322467334));
            FormatExpression(a.Target);
        }
    }

    #endregion
}
