/*
 * The expression writers of the shared T-SQL printer: one writer per expression node type that
 * PrintNode dispatches to, with the helpers they share (operators and precedence, window frames,
 * column and value lists, query statements). Written after the Synapse printer's writers for the
 * same node types, with its helper names mapped to this class's own; the node types the Synapse
 * printer has no writer for follow the warehouse printer's forms.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Omni;

namespace Parser.TSQL.Base;

public partial class StringOutput
{
        /// <summary>
        /// Each qualifier prefix is written together with its trailing separator only when it is
        /// present. For example, with only SchemaIdentifier and ObjectIdentifier set, the output is
        /// the schema name, one separator and the object name, with no leading separators.
        /// ObjectIdentifier is always written.
        /// </summary>
        internal void WriteMultiPartName(FullyQualifiedNameNode a)
        {
            if (a.ServerIdentifier != null)
            {
                PrintIdentifier(a.ServerIdentifier);
                WriteSeparator();
            }

            if (a.DatabaseIdentifier != null)
            {
                PrintIdentifier(a.DatabaseIdentifier);
                WriteSeparator();
            }

            if (a.SchemaIdentifier != null)
            {
                PrintIdentifier(a.SchemaIdentifier);
                WriteSeparator();
            }

            PrintIdentifier(a.ObjectIdentifier);
            // The alias here comes from this node's own Inner field. Dispatch through
            // WriteExpression calls WriteExpressionAlias afterwards as well.
            if (a.Inner != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                PrintIdentifier(a.Inner);
            }
        }

        internal void WriteMultiPartNameWithSpace(FullyQualifiedNameNode a)
        {
            WriteMultiPartName(a);
            Space();
        }

        internal void WriteNumericValue(NumericLiteral a)
        {
            Out(a.GetName());
        }

        internal void WriteIdentifierValue(QuotedStringLiteral a)
        {
            Out(a.GetName());
        }

        internal void WriteValuesRow(OwnedEntriesNode a)
        {
            this.PrintCommaSeparatedList<SqlExpression>(a.Entries, new System.Action<SqlExpression>(PrintNode), true);
        }

        /// <summary>
        /// Writes the option keyword, then each option comma-separated. Hint writes SecondChild as
        /// a query hint, and Label writes a keyword, an equals sign and the FirstChild literal. Any
        /// other option type throws partway through the list.
        /// </summary>
        internal void WriteOptionClause(Parser.TSQL.Base.Ast.OptionClause a)
        {
            KeywordSpace(StringResolver.GetString(-322466602));
            this.PrintCommaSeparatedList<QueryOptionNode>(a.Options, new System.Action<QueryOptionNode>(option =>
            {
                switch (option.GetOptionType())
                {
                case Parser.TSQL.Base.QueryOptionType.Hint:
                    PrintQueryHint(option.SecondChild);
                    return;
                case Parser.TSQL.Base.QueryOptionType.Label:
                    Keyword(StringResolver.GetString(-322480706));
                    Eq();
                    WriteIdentifierValue(option.FirstChild);
                    return;
                default:
                    throw new System.ArgumentOutOfRangeException();
                }
            }), true);
        }

        /// <summary>
        /// Either a nested statement is written recursively inside parentheses, optionally followed
        /// by a separator and its OrderBy select clause, or the plain Query is written. Each
        /// combining clause then adds a line break, its join type, another line break, and its
        /// subquery, so the result is a chain of queries.
        /// </summary>
        internal void WriteFromClause(QueryExpression2 a)
        {
            if (a.Inner4 != null)
            {
                PrintOpenParen();
                WriteFromClause(a.Inner4);
                PrintCloseParen();
                if (a.OrderBy != null)
                {
                    WriteSeparator();
                    WriteSelectCore(a.OrderBy);
                }
            }
            else
            {
                PrintQuerySpecification(a.Query);
            }

            if (a.Clauses.Any)
            {
                foreach (JoinClause2 clause in a.Clauses)
                {
                    NewLine();
                    PrintQueryJoinType(clause.GetJoinType());
                    NewLine();
                    WriteQuerySpecification(clause.Source);
                }
            }
        }

        internal void WriteDefaultValue(EmptyTypedNode a)
        {
            Out(StringResolver.GetString(-322465068));
        }

        /// <summary>
        /// Only the left operand is checked against level 41. The right operand goes straight to
        /// PrintNode, so any wrapping it needs must come from its own node type's writer.
        /// </summary>
        internal void WriteLikePredicate(BinaryPredicateNode a)
        {
            WriteWithPrecedence(a.LeftOperand, 41);
            Space();
            if (a.GetIsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322471111));
            }

            KeywordSpace(StringResolver.GetString(-322481604));
            PrintNode(a.RightOperand);
        }

        /// <summary>
        /// All three operands need level 41, so a comparison or a predicate in any position is
        /// wrapped. This keeps the connecting keyword, which is the same string WriteOperator
        /// writes for And, from being read as part of an operand.
        /// </summary>
        internal void WriteBetweenPredicate(TernaryExpression a)
        {
            WriteWithPrecedence(a.Condition, 41);
            Space();
            if (a.GetNegated())
            {
                KeywordSpace(StringResolver.GetString(-322471111));
            }

            KeywordSpace(StringResolver.GetString(-322481359));
            WriteWithPrecedence(a.ThenBranch, 41);
            Space();
            KeywordSpace(StringResolver.GetString(-322467795));
            WriteWithPrecedence(a.ElseBranch, 41);
        }

        /// <summary>
        /// Left is written without a precedence check, followed by the optional negation keyword,
        /// the predicate keyword and an opening parenthesis. Inside, the Operator subquery and the
        /// Operands list are independent, so both are written, back to back, when both are set.
        /// </summary>
        internal void WriteFullTextClause(NegatableConditionNode a)
        {
            PrintNode(a.Left);
            Space();
            if (a.IsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322471111));
            }

            KeywordSpace(StringResolver.GetString(-322481657));
            PrintOpenParen();
            if (a.Operator != null)
            {
                WriteQuerySpecification(a.Operator);
            }

            // Each operand is followed by ListCommaSpace, and TrimToPosition runs only on this
            // path. The whitespace trim below runs in every case, before the closing parenthesis.
            if (a.Operands.Any)
            {
                foreach (SqlExpression operand in a.Operands)
                {
                    PrintNode(operand);
                    ListCommaSpace();
                }

                TrimToPosition();
            }

            TrimWhiteSpace();
            PrintCloseParen();
        }

        /// <summary>
        /// The operand needs level 41, so a comparison (40) is wrapped but a bitwise expression
        /// (45) is not. Two keywords follow, with the negation keyword between them when IsNegated
        /// is true. The last keyword is the same resolved string that WriteNullLiteral writes.
        /// </summary>
        internal void WriteSpecialCastClause(NotExpression2 a)
        {
            WriteWithPrecedence(a.Operand, 41);
            Space();
            KeywordSpace(StringResolver.GetString(-322481650));
            if (a.IsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322471111));
            }

            Keyword(StringResolver.GetString(-322465068));
        }

        internal void WriteNullValue(SimpleNode a)
        {
            Out(StringResolver.GetString(-322476199));
        }

        /// <summary>
        /// Operand is written without a precedence check. The quantifier keyword has a space on
        /// both sides, and the subquery goes inside parentheses. Any other comparison type throws
        /// after Operand has already been written.
        /// </summary>
        internal void WriteQuantifiedComparison(QuantifiedComparison a)
        {
            PrintNode(a.Operand);
            switch (a.GetComparisonType())
            {
            case Parser.TSQL.Base.QuantifiedComparisonType.All:
                KeywordSpaceBoth(StringResolver.GetString(-322510090));
                break;
            case Parser.TSQL.Base.QuantifiedComparisonType.Some:
                KeywordSpaceBoth(StringResolver.GetString(-322481613));
                break;
            default:
                throw new System.ArgumentOutOfRangeException();
            }

            PrintOpenParen();
            PrintNode(a.Subquery);
            PrintCloseParen();
        }

        /// <summary>
        /// The left operand needs the operator's own level and the right one level higher, which
        /// keeps left-associative chains unwrapped and marks right-nested ones. For subtraction
        /// (50), (a - b) - c has a left child at 50, which is not below 50, so it prints without
        /// delimiters. a - (b - c) has a right child at 50, which is below 51, so it keeps them.
        /// For a * (b + c), the sum at 50 is below 61 and gets wrapped.
        /// </summary>
        internal void WriteBinaryExpression(BinaryExpression2 a)
        {
            int precedence = GetOperatorPrecedence(a.GetOperatorType());
            WriteWithPrecedence(a.Left, precedence);
            Space();
            WriteOperator(a.GetOperatorType());
            Space();
            WriteWithPrecedence(a.Right, precedence + 1);
        }

        /// <summary>
        /// The operand needs level 30, so Or (10) and And (20) operands are wrapped, while
        /// comparisons and predicates (40) are not. For example, a negated And prints the keyword
        /// and then the And expression inside the delimiters.
        /// </summary>
        internal void WriteCollateClause(WrapperNode10 a)
        {
            KeywordSpace(StringResolver.GetString(-322471111));
            WriteWithPrecedence(a.Inner5, 30);
        }

        /// <summary>
        /// The sign strings for Positive and Negative are the same resolved strings that
        /// WriteOperator writes for Addition and Subtraction.
        /// </summary>
        internal void WriteUnaryOperator(UnaryExpression3 a)
        {
            switch (a.GetOperatorType())
            {
            case Parser.TSQL.Base.UnaryOperatorType.Positive:
                Out(StringResolver.GetString(-322481464));
                break;
            case Parser.TSQL.Base.UnaryOperatorType.Negative:
                Out(StringResolver.GetString(-322512227));
                break;
            case Parser.TSQL.Base.UnaryOperatorType.BitwiseNot:
                Out(StringResolver.GetString(-322481472));
                break;
            default:
                throw new System.ArgumentOutOfRangeException();
            }

            // The operand needs level 70, so every binary expression (60 or below) and every
            // predicate gets wrapped, while a nested unary (70) or a plain value (200) does not.
            // For example, a negated sum writes the sign, then the sum inside the delimiters.
            WriteWithPrecedence(a.Operand, 70);
        }

        internal void WriteRawValue(NamedLiteral a)
        {
            Out(a.GetName());
        }

        /// <summary>
        /// ElseExpression is written right after the opening keyword. The branch pairs take
        /// WhenExpressions[i] with ThenExpressions[i], so ThenExpressions must have at least as
        /// many entries as WhenExpressions, or indexing throws. OperandExpression comes last, after
        /// its own keyword. Each branch starts on a new line inside the indent that IncreaseIndent
        /// opens and WriteIndentEnd closes.
        /// </summary>
        internal void WriteCaseExpression(CaseExpression2 a)
        {
            KeywordSpace(StringResolver.GetString(-322481442));
            PrintNode(a.ElseExpression);
            IncreaseLevel();
            for (int i = 0; i < a.WhenExpressions.Count; i++)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322481451));
                PrintNode(a.WhenExpressions[i]);
                Space();
                KeywordSpace(StringResolver.GetString(-322467805));
                PrintNode(a.ThenExpressions[i]);
            }

            if (a.OperandExpression != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322476457));
                PrintNode(a.OperandExpression);
            }

            EndIndentedBlock();
            Keyword(StringResolver.GetString(-322466437));
        }

        /// <summary>
        /// Follows the same layout as WriteCaseExpression but has no expression after the opening
        /// keyword. OtherItems must be at least as long as Items. The closing keyword is written
        /// with a trailing space, where WriteCaseExpression writes it without one.
        /// </summary>
        internal void WriteSimpleCaseExpression(ClauseListNode4 a)
        {
            KeywordSpace(StringResolver.GetString(-322481442));
            IncreaseLevel();
            for (int i = 0; i < a.Items.Count; i++)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322481451));
                PrintNode(a.Items[i]);
                Space();
                KeywordSpace(StringResolver.GetString(-322467805));
                PrintNode(a.OtherItems[i]);
            }

            if (a.LeadItem != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322476457));
                PrintNode(a.LeadItem);
            }

            EndIndentedBlock();
            KeywordSpace(StringResolver.GetString(-322466437));
        }

        internal void WriteLiteralValue(NamedNode3 a)
        {
            Out(a.GetName());
        }

        internal void WriteBinaryLiteral(RealLiteral2 a)
        {
            Out(a.GetName());
        }

        /// <summary>
        /// Writes up to three arguments. First and Second each may carry an alias (Third and
        /// Fourth) right after them, before the next comma, and Fifth is an optional third
        /// argument.
        /// </summary>
        internal void WriteConvertClause(ChildFiveNode a)
        {
            Keyword(StringResolver.GetString(-322439110));
            PrintOpenParen();
            PrintNode(a.First);
            if (a.Third != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                PrintIdentifier(a.Third);
            }

            CommaSpace();
            PrintNode(a.Second);
            if (a.Fourth != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                PrintIdentifier(a.Fourth);
            }

            if (a.Fifth != null)
            {
                CommaSpace();
                PrintNode(a.Fifth);
            }

            PrintCloseParen();
        }

        /// <summary>
        /// Writes the keyword, Key, a second keyword, and then Value through PrintDataType,
        /// all in parentheses, followed by an optional Inner alias. WriteCreateStatisticsClause, WriteSetClause
        /// and WriteSqlAssignment use the same layout with other fields.
        /// </summary>
        internal void WriteAlterTableClause(TypedPairNode a)
        {
            Keyword(StringResolver.GetString(-322561486));
            PrintOpenParen();
            PrintNode(a.Key);
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintDataType(a.Value);
            PrintCloseParen();
            if (a.Inner != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                PrintIdentifier(a.Inner);
            }
        }

        /// <summary>
        /// Selector goes through WriteConstraintClause. WhenValue is always written and ElseValue
        /// only when set. The optional Inner alias follows the closing parenthesis.
        /// </summary>
        internal void WriteCreateIndexClause(PredicateExpression a)
        {
            Keyword(StringResolver.GetString(-322561600));
            PrintOpenParen();
            PrintDataType(a.Selector);
            CommaSpace();
            PrintNode(a.WhenValue);
            if (a.ElseValue != null)
            {
                CommaSpace();
                PrintNode(a.ElseValue);
            }

            PrintCloseParen();
            if (a.Inner != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                PrintIdentifier(a.Inner);
            }
        }

        /// <summary>
        /// Writes a keyword, then the subquery inside parentheses; the body comes from Inner2.
        /// </summary>
        internal void WriteExistsClause(WrappedNode2 a)
        {
            KeywordSpace(StringResolver.GetString(-322481416));
            PrintOpenParen();
            WriteQuerySpecification(a.Inner2);
            PrintCloseParen();
        }

        /// <summary>
        /// Operand is written through WriteConstraintClause. First and Second are written together
        /// whenever either one is set; if only one is set, the other reaches WriteExpression as
        /// null and prints that method's null keyword.
        /// </summary>
        internal void WriteCreateSequenceClause(IdentityFunction2 a)
        {
            KeywordSpace(StringResolver.GetString(-322443997));
            PrintOpenParen();
            PrintDataType(a.Operand);
            if (a.Second != null || a.First != null)
            {
                CommaSpace();
                PrintNode(a.First);
                CommaSpace();
                PrintNode(a.Second);
            }

            PrintCloseParen();
        }

        /// <summary>
        /// Writes a fixed keyword, then Inner7 as a qualified name inside parentheses.
        /// </summary>
        internal void WriteCreateSchemaClause(WrappedNode5 a)
        {
            Keyword(StringResolver.GetString(-322447140));
            PrintOpenParen();
            WriteMultiPartName(a.Inner7);
            PrintCloseParen();
        }

        /// <summary>
        /// Writes a two-argument call form: a fixed keyword, then both operands, comma-separated,
        /// inside parentheses. WriteObjectExpression has the same shape with a different keyword.
        /// </summary>
        internal void WriteCreateRoleClause(BinaryOperatorNode a)
        {
            Keyword(StringResolver.GetString(-322439126));
            PrintOpenParen();
            PrintNode(a.LeftOperand);
            CommaSpace();
            PrintNode(a.RightOperand);
            PrintCloseParen();
        }

        internal void WriteCreateUserClause(BinaryTypedNode a)
        {
            Keyword(StringResolver.GetString(-322439062));
            PrintOpenParen();
            PrintNode(a.LeftTyped);
            CommaSpace();
            PrintNode(a.RightTyped);
            PrintCloseParen();
        }

        /// <summary>
        /// The switch has no default branch, so a percentile type other than the two handled writes
        /// no leading keyword and carries on without throwing. Value is always written in
        /// parentheses. The ordering column goes through PrintConstraintEntry. The second keyword
        /// and its parentheses are always written, and they stay empty when Partition is null.
        /// </summary>
        internal void WritePercentileFunction(PercentileFunction a)
        {
            switch (a.GetPercentileType())
            {
            case Parser.TSQL.Base.PercentileFunctionType.PercentileCont:
                KeywordSpace(StringResolver.GetString(-322437326));
                break;
            case Parser.TSQL.Base.PercentileFunctionType.PercentileDisc:
                KeywordSpace(StringResolver.GetString(-322437284));
                break;
            }

            PrintOpenParen();
            PrintNode(a.Value);
            PrintCloseParen();
            // The indent opened here is closed by WriteTrimmedIndentEnd at the end, so the two
            // trailing parts sit inside one indented block.
            BeginIndentedBlock();
            KeywordSpace(StringResolver.GetString(-322481178));
            PrintOpenParen();
            WriteAliasedExpression(a.Order);
            PrintCloseParen();
            NewLine();
            KeywordSpace(StringResolver.GetString(-322481387));
            PrintOpenParen();
            if (a.Partition != null)
            {
                WriteColumnList(a.Partition);
            }

            PrintCloseParen();
            EndBlockTrimTab();
        }

        internal void WriteCreateStatisticsClause(HeadBodyNode a)
        {
            Keyword(StringResolver.GetString(-322561569));
            PrintOpenParen();
            PrintNode(a.Head);
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintDataType(a.Body);
            PrintCloseParen();
            if (a.Inner != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                PrintIdentifier(a.Inner);
            }
        }

        /// <summary>
        /// Source goes through PrintDataType, then Left, then an optional Right,
        /// comma-separated inside parentheses.
        /// </summary>
        internal void WriteCreateSequenceOptionClause(TryConvertFunction a)
        {
            Keyword(StringResolver.GetString(-322567173));
            PrintOpenParen();
            PrintDataType(a.Source);
            CommaSpace();
            PrintNode(a.Left);
            if (a.Right != null)
            {
                CommaSpace();
                PrintNode(a.Right);
            }

            PrintCloseParen();
        }

        internal void WriteCreateTypeClause(HeadMiddleTailNode a)
        {
            Keyword(StringResolver.GetString(-322443282));
            PrintOpenParen();
            PrintNode(a.Head);
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintDataType(a.Middle);
            PrintCloseParen();
            // The test reads Tail, but the identifier written after the keyword is Inner.
            if (a.Tail != null)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467830));
                PrintIdentifier(a.Inner);
            }
        }

        internal void WriteAlterSchemaClause(JoinClause a)
        {
            Keyword(StringResolver.GetString(-322446995));
            PrintOpenParen();
            PrintNode(a.Source);
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintDataType(a.JoinedTable);
            PrintCloseParen();
            // The test reads JoinCondition, but the identifier written after the keyword is Inner.
            if (a.JoinCondition != null)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467830));
                PrintIdentifier(a.Inner);
            }
        }

        /// <summary>
        /// Writes the keyword with Operand in parentheses, then a window clause when Body is set.
        /// </summary>
        internal void WriteCreateCursorClause(WrappedOperandNode a)
        {
            Keyword(StringResolver.GetString(-322438034));
            PrintOpenParen();
            PrintNode(a.Operand);
            PrintCloseParen();
            if (a.Body != null)
            {
                Space();
                WriteFunctionOptions(a.Body);
            }
        }

        /// <summary>
        /// Writes Body, then an optional ordering clause (flag false, where WriteOverClause passes
        /// true). An optional Modifier follows on a new line.
        /// </summary>
        internal void WriteQuerySpecification(QueryExpressionNode a)
        {
            WriteFromClause(a.Body);
            if (a.Clause != null)
            {
                PrintTableVariableDeclaration(a.Clause, false);
            }

            if (a.Modifier != null)
            {
                NewLine();
                PrintForClause(a.Modifier);
            }
        }

        /// <summary>
        /// Writes the keyword and an opening parenthesis, then three optional parts in a fixed
        /// order: Source as a column list, Condition as an ordering clause, and Alias as a row or
        /// range frame. All three may be null, which gives empty parentheses.
        /// </summary>
        internal void WriteFunctionOptions(FourPartNode a)
        {
            KeywordSpace(StringResolver.GetString(-322481387));
            PrintOpenParen();
            if (a.Source != null)
            {
                WriteColumnList(a.Source);
            }

            if (a.Condition != null)
            {
                // The space is added only when something already follows the opening parenthesis.
                // For example, with Source null the output ends in the parenthesis itself, so the
                // ordering clause is written directly after it; with Source set, a space separates
                // them.
                if (!IsLastCharOpenParen('('))
                {
                    Space();
                }

                PrintTableVariableDeclaration(a.Condition, true);
            }

            if (a.Alias != null)
            {
                Space();
                WriteRowRangeClause(a.Alias);
            }

            PrintCloseParen();
        }

        /// <summary>
        /// Writes a keyword with two or three comma-separated parts; ThirdPart is optional. When
        /// there are no clauses and no Tail, it returns right after the closing parenthesis, so the
        /// new line and the keyword below are written only when something follows them.
        /// </summary>
        internal void WriteLeadLagFunction(MultiPartNode a)
        {
            KeywordSpace(StringResolver.GetString(-322443307));
            PrintOpenParen();
            PrintNode(a.FirstPart);
            CommaSpace();
            PrintNode(a.SecondPart);
            if (a.ThirdPart != null)
            {
                CommaSpace();
                PrintNode(a.ThirdPart);
            }

            PrintCloseParen();
            if (a.Clauses.Count == 0 && a.Tail == null)
            {
                return;
            }

            NewLine();
            KeywordSpace(StringResolver.GetString(-322467341));
            // Tail and Clauses are alternatives: if Tail is set, Clauses is not written at all,
            // even when it has entries.
            if (a.Tail != null)
            {
                WriteMultiPartName(a.Tail);
            }
            else
            {
                PrintOpenParen();
                BeginIndentedBlock();
                // Each clause is followed by an indented line break, including the last one,
                // before the trim call and the indent end.
                foreach (ExpressionQuadNode clause in a.Clauses)
                {
                    WriteMergeWhenClause(clause);
                    PrintIndentedLine();
                }

                TrimPosition();
                EndIndentedBlock();
                PrintCloseParen();
            }

            // Options is written as an identifier after the keyword that WriteColumnDefinition and
            // WriteDerivedTable also use before a trailing name.
            if (a.Options != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467819));
                PrintIdentifier(a.Options);
            }
        }

        /// <summary>
        /// The derived table type picks which of Part1 through Part6 is written inside the
        /// parentheses; the other parts are ignored. An unknown type throws after the opening
        /// parenthesis has already been written.
        /// </summary>
        internal void WriteDerivedTable(DerivedTableNode a)
        {
            PrintOpenParen();
            switch (a.GetDerivedTableType())
            {
            case Parser.TSQL.Base.DerivedTableType.Subquery:
                WriteQuerySpecification(a.Part1);
                break;
            case Parser.TSQL.Base.DerivedTableType.Values:
                WriteValuesClause(a.Part2);
                break;
            case Parser.TSQL.Base.DerivedTableType.Merge:
                PrintMergeStatement(a.Part3);
                break;
            case Parser.TSQL.Base.DerivedTableType.Update:
                PrintCreateFunction(a.Part4);
                break;
            case Parser.TSQL.Base.DerivedTableType.Insert:
                PrintCreateIndex(a.Part5);
                break;
            case Parser.TSQL.Base.DerivedTableType.Delete:
                PrintCreateView(a.Part6);
                break;
            default:
                throw new System.ArgumentOutOfRangeException();
            }

            PrintCloseParen();
            // With no Part7 name, the method stops here, so Items is never written without a name
            // before it.
            if (a.Part7 == null)
            {
                return;
            }

            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            PrintIdentifier(a.Part7);
            // Items is written only when it has entries, and the call passes true where
            // WriteValuesClause passes false for its rows.
            if (a.Items.Any)
            {
                this.PrintCommaSeparatedList<SimpleName>(a.Items, new System.Action<SimpleName>(PrintIdentifier), true);
            }
        }

        /// <summary>
        /// When deferred, an optional Value identifier and a fixed string come first.
        /// WriteSelectTop may add a qualified name, and the options follow as a comma-separated
        /// list. All of these run in the deferred case too.
        /// </summary>
        internal void WriteSelectCore(QueryOptionsNode a)
        {
            if (a.GetIsDeferred())
            {
                if (a.Value != null)
                {
                    PrintIdentifier(a.Value);
                }

                Out(StringResolver.GetString(-322508489));
            }

            WriteSelectTop(a);
            this.PrintCommaSeparatedList<WrappedNode6>(a.Options, new System.Action<WrappedNode6>(WriteSelectItem), true);
        }

		/// <summary>
		/// Writes one resolved string with Out instead of a keyword helper. The function and
		/// procedure writers put it between the three identifiers of their first body form.
		/// </summary>
		internal void WriteSeparator()
		{
			Out(StringResolver.GetString(-322504098));

		}

        /// <summary>
        /// The common alias step for every node type that WriteExpression dispatches: a space, the
        /// alias keyword and the Inner identifier, or nothing when Inner is null.
        /// </summary>
        internal void WriteExpressionAlias(SqlExpression a)
        {
            if (a.Inner == null)
            {
                return;
            }

            Space();
            KeywordSpace(StringResolver.GetString(-322479418));
            PrintIdentifier(a.Inner);
        }

    /// <summary>
    /// Emits one query option by switching on its hint type. Hints that take a value read it from
    /// different properties: Top for the first three value hints, Limit for the two grant-percent
    /// hints (written with an equals sign), Fetch for the trace hint, Target for the plan hint.
    /// Flag hints write a single keyword. Any hint type without a case here throws
    /// ArgumentOutOfRangeException, so a new enum member needs a case.
    /// </summary>
    void PrintQueryHint(QueryOptionsNode2 a)
    {
      var b = a.GetHintType();
      switch (b)
      {
        case QueryHintType.MaxRecursion:
          KeywordSpace(StringResolver.GetString(-322480718));
          PrintNode(a.Top);
          break;
        case QueryHintType.Recompile:
          Keyword(StringResolver.GetString(-322479725));
          break;
        case QueryHintType.MaxDop:
          KeywordSpace(StringResolver.GetString(-322467577));
          PrintNode(a.Top);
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
          PrintNode(a.Top);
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
        // Writes the keyword and a space, then a nested switch chooses between the resolved
        // keyword alone and a list of per-variable assignments. Any other OptimizeForType throws.
        case QueryHintType.Optimize:
          KeywordSpace(StringResolver.GetString(-322480771));
          var OptimizeForType = a.GetOptimizeType();
          switch (OptimizeForType)
          {
            case Base.OptimizeForType.Unknown:
              Keyword(StringResolver.GetString(-322480792));
              break;
            case Base.OptimizeForType.Variables:
              // The same resolved string used for the Unknown case is also what
              // PrintOptimizeForVariable writes for a variable with no value.
              PrintCommaSeparatedList(a.Hints, PrintOptimizeForVariable, true);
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
          PrintNode(a.Limit);
          break;
        case QueryHintType.MinGrantPercent:
          Keyword(StringResolver.GetString(-322480195));
          Eq();
          PrintNode(a.Limit);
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
          PrintNode(a.Fetch);
          break;
        case QueryHintType.RobustPlan:
          Keyword(StringResolver.GetString(-322480327));
          break;
        // Writes its own parentheses around the qualifier and the hint list. It passes false as
        // the list flag, while most other lists in this file pass true.
        case QueryHintType.TableHint:
          Keyword(StringResolver.GetString(-322480345));
          PrintOpenParen();
          WriteMultiPartName(a.Qualifier);
          CommaSpace();
          PrintCommaSeparatedList(a.Arguments, PrintTableHint, false);
          PrintCloseParen();
          break;
        case QueryHintType.UseHint:
          Keyword(StringResolver.GetString(-322480300));
          // The items are written through WriteIdentifierValue, the same writer used for the single
          // Target of the next case.
          PrintCommaSeparatedList(a.SelectItems, WriteIdentifierValue, true);
          break;
        case QueryHintType.UsePlan:
          KeywordSpace(StringResolver.GetString(-322480313));
          WriteIdentifierValue(a.Target);
          break;
        default:
          throw new ArgumentOutOfRangeException();
      }
    }

    /// <summary>
    /// Writes the keyword for one of four set operators between query expressions, always followed
    /// by a space. Any other QueryJoinType throws with a resolved message string.
    /// </summary>
    void PrintQueryJoinType(QueryJoinType queryJoinType)
    {
      switch (queryJoinType)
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
          throw new ArgumentOutOfRangeException(StringResolver.GetString(-322621172));
      }
    }

        /// <summary>
        /// Wraps the child in the two delimiter strings only when its level is strictly below the
        /// level required. A null child skips the check and reaches WriteExpression's null case.
        /// </summary>
        internal void WriteWithPrecedence(SqlExpression a, int precedence)
        {
            if (a != null && GetExpressionPrecedence(a) < precedence)
            {
                Out(StringResolver.GetString(-322502792));
                PrintNode(a);
                Out(StringResolver.GetString(-322502800));
                return;
            }

            PrintNode(a);
        }

        /// <summary>
        /// Writes only the operator symbol; WriteBinaryExpression adds the spaces around it. Any
        /// operator not listed throws with a resolved message.
        /// </summary>
        internal void WriteOperator(Parser.TSQL.Base.OperatorType a)
        {
            switch (a)
            {
            case Parser.TSQL.Base.OperatorType.Addition:
                Out(StringResolver.GetString(-322481464));
                return;
            case Parser.TSQL.Base.OperatorType.Subtraction:
                Out(StringResolver.GetString(-322512227));
                return;
            case Parser.TSQL.Base.OperatorType.Multiplication:
                Out(StringResolver.GetString(-322505900));
                return;
            case Parser.TSQL.Base.OperatorType.Division:
                Out(StringResolver.GetString(-322509685));
                return;
            case Parser.TSQL.Base.OperatorType.Equality:
                Out(StringResolver.GetString(-322463881));
                return;
            case Parser.TSQL.Base.OperatorType.Inequality:
                Out(StringResolver.GetString(-322481626));
                return;
            case Parser.TSQL.Base.OperatorType.GreaterThan:
                Out(StringResolver.GetString(-322481569));
                return;
            case Parser.TSQL.Base.OperatorType.LessThan:
                Out(StringResolver.GetString(-322481577));
                return;
            case Parser.TSQL.Base.OperatorType.GreaterThanOrEqual:
                Out(StringResolver.GetString(-322481585));
                return;
            case Parser.TSQL.Base.OperatorType.LessThanOrEqual:
                Out(StringResolver.GetString(-322481596));
                return;
            case Parser.TSQL.Base.OperatorType.And:
                Out(StringResolver.GetString(-322467795));
                return;
            case Parser.TSQL.Base.OperatorType.Or:
                Out(StringResolver.GetString(-322481539));
                return;
            case Parser.TSQL.Base.OperatorType.Modulo:
                Out(StringResolver.GetString(-322481550));
                return;
            case Parser.TSQL.Base.OperatorType.BitwiseAnd:
                Out(StringResolver.GetString(-322505892));
                return;
            case Parser.TSQL.Base.OperatorType.BitwiseOr:
                Out(StringResolver.GetString(-322441907));
                return;
            case Parser.TSQL.Base.OperatorType.BitwiseXor:
                Out(StringResolver.GetString(-322481558));
                return;
            default:
                throw new System.ArgumentOutOfRangeException(StringResolver.GetString(-322518241));
            }
        }

        /// <summary>
        /// Maps operators to binding levels, where higher binds tighter: Or 10, And 20, comparisons
        /// 40, bitwise 45, additive 50, multiplicative 60. Unknown operators fall back to 40 here,
        /// while WriteOperator throws for them. The gaps leave room for the NOT form at 30, for
        /// predicates at 40 and the 41 they require of their operands, and for unary at 70.
        /// </summary>
        private static int GetOperatorPrecedence(Parser.TSQL.Base.OperatorType a)
        {
            switch (a)
            {
            case Parser.TSQL.Base.OperatorType.Or:
                return 10;
            case Parser.TSQL.Base.OperatorType.And:
                return 20;
            case Parser.TSQL.Base.OperatorType.Equality:
            case Parser.TSQL.Base.OperatorType.GreaterThan:
            case Parser.TSQL.Base.OperatorType.GreaterThanOrEqual:
            case Parser.TSQL.Base.OperatorType.Inequality:
            case Parser.TSQL.Base.OperatorType.LessThan:
            case Parser.TSQL.Base.OperatorType.LessThanOrEqual:
                return 40;
            case Parser.TSQL.Base.OperatorType.BitwiseAnd:
            case Parser.TSQL.Base.OperatorType.BitwiseOr:
            case Parser.TSQL.Base.OperatorType.BitwiseXor:
                return 45;
            case Parser.TSQL.Base.OperatorType.Addition:
            case Parser.TSQL.Base.OperatorType.Subtraction:
                return 50;
            case Parser.TSQL.Base.OperatorType.Division:
            case Parser.TSQL.Base.OperatorType.Modulo:
            case Parser.TSQL.Base.OperatorType.Multiplication:
                return 60;
            default:
                return 40;
            }
        }

        /// <summary>
        /// Writes two keywords, then the items. Every item, including the last, is followed by
        /// ListCommaSpace, so the final separator is already written when the trim call runs.
        /// </summary>
        internal void WriteColumnList(ExpressionList2 a)
        {
            KeywordSpace(StringResolver.GetString(-322481475));
            KeywordSpace(StringResolver.GetString(-322481896));
            foreach (SqlExpression item in a.Items)
            {
                PrintNode(item);
                ListCommaSpace();
            }

            TrimPosition();
        }

        /// <summary>
        /// Writes the frame keyword for Range or Rows, then the extent. Any other type throws
        /// before the extent is written.
        /// </summary>
        internal void WriteRowRangeClause(RowRangeClause a)
        {
            switch (a.GetRangeType())
            {
            case Parser.TSQL.Base.RowRangeClauseType.Range:
                KeywordSpace(StringResolver.GetString(-322481347));
                break;
            case Parser.TSQL.Base.RowRangeClauseType.Rows:
                KeywordSpace(StringResolver.GetString(-322467476));
                break;
            default:
                throw new System.ArgumentOutOfRangeException();
            }

            WriteWindowFrameExtent(a.BoundValue);
        }

        /// <summary>
        /// Reads the last character already written to Builder. It returns false for an empty
        /// builder, which avoids indexing at minus one. WriteOverClause uses it to decide whether a
        /// space is needed after an opening parenthesis.
        /// </summary>
        private bool IsLastCharOpenParen(char a)
        {
            if (Builder.Length == 0)
            {
                return false;
            }

            System.Text.StringBuilder builder = Builder;
            return builder[builder.Length - 1] == a;
        }

        /// <summary>
        /// Writes FirstOperand and a space, then the Separator part through WriteConstraintClause.
        /// Trailer and SecondOperand are each optional and each is preceded by a space when
        /// present; SecondOperand also gets the alias keyword.
        /// </summary>
        internal void WriteMergeWhenClause(ExpressionQuadNode a)
        {
            PrintIdentifier(a.FirstOperand);
            Space();
            PrintDataType(a.Separator);
            if (a.Trailer != null)
            {
                Space();
                PrintNode(a.Trailer);
            }

            if (a.SecondOperand != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                PrintIdentifier(a.SecondOperand);
            }
        }

        /// <summary>
        /// Writes the removable separator text. If the output then ends with the string
        /// BuilderEndsWithNewLine tests for, only tabs for the current Level are appended;
        /// otherwise NewLine is called instead.
        /// </summary>
        internal void PrintIndentedLine()
        {
            PrintOpeningParenthesis();
            if (BuilderEndsWithNewLine())
            {
                PrintIndentation();
                return;
            }

            NewLine();
        }

        /// <summary>
        /// Rows are written inside an indented block. The outer list of rows is written with flag
        /// false and each row's values with flag true.
        /// </summary>
        internal void WriteValuesClause(EntryListNode3 a)
        {
            KeywordSpace(StringResolver.GetString(-322466935));
            BeginIndentedBlock();
            this.PrintCommaSeparatedList<OwnedEntriesNode>(a.Entries, new System.Action<OwnedEntriesNode>(WriteValuesRow), false);
            EndIndentedBlock();
        }

        /// <summary>
        /// Writes Name only when it is set; otherwise nothing is written.
        /// </summary>
        internal void WriteSelectTop(QueryOptionsNode a)
        {
            if (a.Name != null)
            {
                WriteMultiPartName(a.Name);
            }
        }

        /// <summary>
        /// Writes the same keyword that WriteTableDeclaration writes for GetIsAll before the
        /// operand, when IsNegated is true.
        /// </summary>
        internal void WriteSelectItem(WrappedNode6 a)
        {
            if (a.IsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322481191));
            }

            PrintNode(a.Operand);
        }

    /// <summary>
    /// Writes one variable of the optimize list. With a Right value it writes the name, an equals
    /// sign and the expression. With a null Right it writes the name followed by the same resolved
    /// keyword as the Unknown branch of PrintQueryHint, with the spacing placed before it.
    /// </summary>
    void PrintOptimizeForVariable(AssignmentNode6 optimizeForVariable)
    {
      PrintIdentifier(optimizeForVariable.Left);
      if (optimizeForVariable.Right != null)
      {
        Eq();
        PrintNode(optimizeForVariable.Right);
      }
      else
        KeywordSpaceBefore(StringResolver.GetString(-322480792));
    }

        /// <summary>
        /// Gives the level of any node. Binary nodes use their operator's level, the NOT form 30,
        /// the four predicate nodes 40 and unary 70. Everything else, such as literals, names,
        /// function forms and parenthesized queries, gets 200, so it is never wrapped.
        /// </summary>
        private static int GetExpressionPrecedence(SqlExpression a)
        {
            switch (a)
            {
            case BinaryExpression2 binary:
                return GetOperatorPrecedence(binary.GetOperatorType());
            case WrapperNode10:
                return 30;
            case TernaryExpression:
            case NegatableConditionNode:
            case BinaryPredicateNode:
            case NotExpression2:
                return 40;
            case UnaryExpression3:
                return 70;
            default:
                return 200;
            }
        }

        /// <summary>
        /// Between reads End, a pair of bounds, and Preceding reads Start, a single bound. The
        /// other field is not used in either case, and any other type throws.
        /// </summary>
        internal void WriteWindowFrameExtent(WindowFrameExtent a)
        {
            switch (a.GetExtentType())
            {
            case Parser.TSQL.Base.WindowFrameExtentType.Between:
                WriteBetweenWindowFrame(a.End);
                return;
            case Parser.TSQL.Base.WindowFrameExtentType.Preceding:
                WritePrecedingWindowFrame(a.Start);
                return;
            default:
                throw new System.ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Removes trailing whitespace, records the position, and only then writes the resolved
        /// text. Because the position is taken before the text, a later
        /// PrintTrimToRememberedPosition deletes exactly this text plus anything after it. For
        /// example, after three CTE columns only the text written after the third one is removed.
        /// </summary>
        internal void PrintOpeningParenthesis()
        {
            TrimWhiteSpace();
            RememberPosition();
            Out(StringResolver.GetString(-322508515));
        }

        private bool BuilderEndsWithNewLine()
        {
            return BuilderEndsWith(StringResolver.GetString(-322508300));
        }

        /// <summary>
        /// Handles a frame with one bound and reuses the same strings as the matching cases of
        /// WriteWindowFrameBound. Unbounded and CurrentRow write one keyword, and Value writes
        /// Bound followed by the keyword.
        /// </summary>
        internal void WritePrecedingWindowFrame(WindowFrameBoundNode a)
        {
            switch (a.GetWindowFrameType())
            {
            case Parser.TSQL.Base.WindowFramePrecedingType.Unbounded:
                Keyword(StringResolver.GetString(-322481373));
                return;
            case Parser.TSQL.Base.WindowFramePrecedingType.Value:
                WriteNumericValue(a.Bound);
                KeywordSpaceBefore(StringResolver.GetString(-322481297));
                return;
            case Parser.TSQL.Base.WindowFramePrecedingType.CurrentRow:
                Keyword(StringResolver.GetString(-322481521));
                return;
            default:
                throw new System.ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Uses the same resolved strings that WriteBetweenPredicate uses and that WriteOperator
        /// writes for And. The two bounds go on either side of the connecting keyword, which has a
        /// space on both sides.
        /// </summary>
        internal void WriteBetweenWindowFrame(TwoOperandNode a)
        {
            KeywordSpace(StringResolver.GetString(-322481359));
            WriteWindowFrameBound(a.First);
            KeywordSpaceBoth(StringResolver.GetString(-322467795));
            WriteWindowFrameBound(a.Second);
        }

        /// <summary>
        /// Compares s against the tail of Builder, walking backwards from the last character. With
        /// a builder of length 5 and s of length 2, Builder[3] and Builder[4] are compared with
        /// s[0] and s[1]. A builder shorter than s returns false, and an empty s always returns
        /// true because the loop never runs.
        /// </summary>
        private bool BuilderEndsWith(string s)
        {
            if (Builder.Length < s.Length)
            {
                return false;
            }

            for (int i = s.Length - 1; i >= 0; --i)
            {
                if (Builder[Builder.Length - s.Length + i] != s[i])
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Fixed bounds write a single keyword. The two value cases write Offset first and then a
        /// keyword with a space before it, so the number comes before the direction word. Any other
        /// bound type throws.
        /// </summary>
        internal void WriteWindowFrameBound(WindowFrameBound a)
        {
            switch (a.GetBoundType())
            {
            case Parser.TSQL.Base.WindowFrameBoundType.UnboundedPreceding:
                Keyword(StringResolver.GetString(-322481373));
                return;
            case Parser.TSQL.Base.WindowFrameBoundType.UnboundedFollowing:
                Keyword(StringResolver.GetString(-322481335));
                return;
            case Parser.TSQL.Base.WindowFrameBoundType.ValuePreceding:
                WriteNumericValue(a.Offset);
                KeywordSpaceBefore(StringResolver.GetString(-322481297));
                return;
            case Parser.TSQL.Base.WindowFrameBoundType.ValueFollowing:
                WriteNumericValue(a.Offset);
                KeywordSpaceBefore(StringResolver.GetString(-322481505));
                return;
            case Parser.TSQL.Base.WindowFrameBoundType.CurrentRow:
                Keyword(StringResolver.GetString(-322481521));
                return;
            default:
                throw new System.ArgumentOutOfRangeException();
            }
        }


        // The writers below stand for node types the Synapse printer has no case for; they follow
        // the warehouse printer's forms (keyword, parenthesized arguments, OVER specification).

        /// <summary>
        /// Writes the keyword and the arguments in parentheses (each present optional one after a
        /// comma), then a space and the window specification.
        /// </summary>
        private void PrintKeywordWithArguments(string keyword, SqlExpression first, SqlExpression? second, SqlExpression? third, FourPartNode window)
        {
            Keyword(keyword);
            PrintOpenParen();
            PrintNode(first);
            if (second is not null)
            {
                CommaSpace();
                PrintNode(second);
            }

            if (third is not null)
            {
                CommaSpace();
                PrintNode(third);
            }

            PrintCloseParen();
            Space();
            WriteFunctionOptions(window);
        }

        /// <summary>
        /// A ranking call with no arguments: the keyword, empty parentheses and, when present, the
        /// window specification (the same form PrintKeywordWithValue writes).
        /// </summary>
        private void PrintRankingCall(string keyword, FourPartNode window)
        {
            Keyword(keyword);
            PrintOpenParen();
            PrintCloseParen();
            if (window != null)
            {
                Space();
                WriteFunctionOptions(window);
            }
        }

        // CUME_DIST() OVER (...), spelled from its token name.
        private void WriteCreateTriggerClause(SingleChildNode4 node) => PrintRankingCall(nameof(TokenId.Cume_Dist), node.Child);

        // PERCENT_RANK() OVER (...), spelled from its token name.
        private void WriteIdentityClause(ParenthesizedNode2 node) => PrintRankingCall(nameof(TokenId.Percent_Rank), node.Inner3);

        // ISJSON(expression), spelled from its token name.
        private void WriteSetClause(ParenthesizedNode5 node)
        {
            Keyword(nameof(TokenId.Isjson));
            PrintOpenParen();
            PrintNode(node.Inner8);
            PrintCloseParen();
        }

        // The arguments go in the order FirstChild, ThirdChild, FourthChild; SecondChild is the window.
        private void WriteCreateTableClause(ChildQuadNode node) =>
            PrintKeywordWithArguments(StringResolver.GetString(-322440633), node.FirstChild, node.ThirdChild, node.FourthChild, node.SecondChild);

        private void WriteCreateFunctionClause(ScopedBlock node) =>
            PrintKeywordWithArguments(StringResolver.GetString(-322440624), node.Condition, node.ElseBranch, node.Finalizer, node.Body);

        private void WriteCreateProcedureClause(ComparisonNode2 node) =>
            PrintKeywordWithArguments(StringResolver.GetString(-322440579), node.Right, null, null, node.Left);

        private void WriteCreateViewClause(ColumnDefinitionNode5 node) =>
            PrintKeywordWithArguments(StringResolver.GetString(-322440669), node.DataType, null, null, node.ColumnName);

        /// <summary>
        /// Left and Right as two parenthesized arguments, then, when Operator holds items, a second
        /// keyword with the parenthesized item list.
        /// </summary>
        private void WriteCreateSynonymClause(BinaryConditionNode node)
        {
            Keyword(StringResolver.GetString(-322561672));
            PrintOpenParen();
            PrintNode(node.Left);
            CommaSpace();
            PrintNode(node.Right);
            PrintCloseParen();
            if (node.Operator is not null && node.Operator.Items is not null && node.Operator.Items.Count > 0)
            {
                Space();
                Keyword(StringResolver.GetString(-322481178));
                PrintOpenParen();
                KeywordSpace(StringResolver.GetString(-322482161));
                PrintCommaSeparatedList<SqlExpression>(node.Operator.Items, PrintNode, false);
                PrintCloseParen();
            }
        }

        /// <summary>
        /// TRIM: the keyword, then in parentheses the side (LEADING/TRAILING, spelled from the TrimType
        /// name) when one is set, the optional characters with their FROM keyword, and
        /// the source.
        /// </summary>
        private void WriteTrimFunction(TrimExpressionNode node)
        {
            Keyword(StringResolver.GetString(-322560624));
            PrintOpenParen();
            var trimType = node.GetTrimType();
            bool sided = trimType is TrimType.Leading or TrimType.Trailing;
            if (sided)
            {
                KeywordSpace(trimType.ToString());
            }

            if (node.TrimCharacters != null)
            {
                PrintNode(node.TrimCharacters);
                Space();
            }

            if (node.TrimCharacters != null || sided)
            {
                Keyword(StringResolver.GetString(-322466470));
                Space();
            }

            PrintNode(node.TrimSource);
            PrintCloseParen();
        }
}
