/*
 * Renders a syntax tree back into query text by appending keywords, identifiers and punctuation
 * through the base output helpers. WriteExpression is the hub: it picks a writer by the node's
 * runtime type, and most writers call back into it for their child nodes, so output is built
 * depth-first, left to right. Nesting of operators is decided by numeric precedence levels: a
 * child whose level is below what its parent needs is wrapped by WriteWithPrecedence. Layout
 * depends on the order of calls, since IsLastCharOpenParen reads the last character already
 * written, and indent starts must be matched by indent ends.
 */
namespace Parser.TSQL.Synapse
{
    public partial class StringOutput : Parser.Base.BaseStringOutput
    {
        /// <summary>
        /// Dispatches on runtime type, and the first matching case wins, so if one node type here
        /// derives from another, the earlier case takes it. Every case that breaks out of the
        /// switch goes on to WriteExpressionAlias, so any node may carry a trailing alias. A null
        /// node writes a single keyword and returns early, skipping the alias step, which would
        /// otherwise read a member of null. Any type not listed throws.
        /// </summary>
        internal void WriteExpression(SqlExpression x)
        {
            switch (x)
            {
            case QueryExpression2 node:
                WriteQueryStatement(node);
                break;
            case DelegatingExpression node:
                WriteParenthesizedQuery(node);
                break;
            case GenericNode node:
                WriteLiteralValue(node);
                break;
            case EmptyTypedNode node:
                WriteNullLiteral(node);
                break;
            case BinaryPredicateNode node:
                WriteInPredicate(node);
                break;
            case TernaryExpression node:
                WriteBetweenPredicate(node);
                break;
            case NegatableConditionNode node:
                WriteExistsPredicate(node);
                break;
            case NotExpression2 node:
                WriteLikePredicate(node);
                break;
            case SimpleNode node:
                WriteStarSelection(node);
                break;
            case QueryOptionsNode node:
                WriteSelectClause(node);
                break;
            case QuantifiedComparison node:
                WriteQuantifiedComparison(node);
                break;
            case BinaryExpression2 node:
                WriteBinaryExpression(node);
                break;
            case WrapperNode10 node:
                WriteNotExpression(node);
                break;
            case UnaryExpression3 node:
                WriteUnaryExpression(node);
                break;
            case NamedLiteral node:
                WriteParameterReference(node);
                break;
            case CaseExpression2 node:
                WriteCaseExpression(node);
                break;
            case ClauseListNode4 node:
                WriteSimpleCaseExpression(node);
                break;
            case QuotedStringLiteral node:
                WriteDateLiteral(node);
                break;
            case NumericLiteral node:
                WriteIntervalLiteral(node);
                break;
            case NamedNode3 node:
                WriteFunctionCall(node);
                break;
            case FullyQualifiedNameNode node:
                WriteColumnReference(node);
                break;
            case RealLiteral2 node:
                WriteDefaultValue(node);
                break;
            case SimpleName node:
                WriteIdentifier(node);
                break;
            case OdbcExpressionNode node:
                WriteCastExpression(node);
                break;
            case ChildFiveNode node:
                WriteConvertExpression(node);
                break;
            case TypedPairNode node:
                WriteForClause(node);
                break;
            case PredicateExpression node:
                WriteCollateClause(node);
                break;
            case IndexDefinition2 node:
                PrintCreateSequenceStatement(node);
                break;
            case WrappedNode2 node:
                WriteParenthesizedSubquery(node);
                break;
            case TableOptionsNode3 node:
                PrintAlterSequenceStatement(node);
                break;
            case IdentityFunction2 node:
                WriteOrderByItem(node);
                break;
            case WrappedNode5 node:
                WriteNewExpression(node);
                break;
            case BinaryOperatorNode node:
                WriteNotPredicate(node);
                break;
            case BinaryTypedNode node:
                WriteObjectExpression(node);
                break;
            case PercentileFunction node:
                WritePercentileFunction(node);
                break;
            case HeadBodyNode node:
                WriteOutClause(node);
                break;
            case TryConvertFunction node:
                WriteRefExpression(node);
                break;
            case HeadMiddleTailNode node:
                WriteSetClause(node);
                break;
            case JoinClause node:
                WriteSqlAssignment(node);
                break;
            case ClauseListNode node:
                WriteTryExpression(node);
                break;
            case AliasedNode node:
                // These three node types share a writer and differ only in the keyword passed to
                // it.
                WriteAssignmentOrArgument(StringResolver.GetString(-322566820), node);
                break;
            case AstLeafNode node:
                WriteAssignmentOrArgument(StringResolver.GetString(-322440200), node);
                break;
            case PlaceholderNode7 node:
                WriteAssignmentOrArgument(StringResolver.GetString(-322567306), node);
                break;
            case WrappedOperandNode node:
                WriteTableHint(node);
                break;
            case ExtendedStatement node:
                WriteTableDeclaration(node);
                break;
            case WrappedExpressionNode node:
                WriteVariableDeclaration(node);
                break;
            case QueryExpressionNode node:
                WriteSubquery(node);
                break;
            case ComparisonNode2 node:
                PrintKeywordWithTypedArgument(StringResolver.GetString(-322440579), node.Right, node.Left);
                break;
            case ContainsPredicate node:
                WriteContainsPredicate(node);
                break;
            case FreeTextFunctionNode node:
                WriteFreeTextPredicate(node);
                break;
            // Some callers pass children that may be null, such as WriteOrderByItem and
            // WriteWithPrecedence, and this case makes those calls print a keyword instead of
            // failing.
            case null:
                Keyword(StringResolver.GetString(-322482080));
                return;
            default:
                throw new System.Exception(StringResolver.GetString(-322481273));
            }

            // This runs for every non-null node that was written, including nodes whose writers
            // already print their own Inner identifier.
            WriteExpressionAlias(x);
        }

        /// <summary>
        /// Writes only the Inner9 identifier; WriteExpression may still add an alias after it.
        /// </summary>
        private void WriteVariableDeclaration(WrappedExpressionNode a)
        {
            WriteIdentifier(a.Inner9);
        }

        /// <summary>
        /// Writes an identifier followed by a parenthesized argument. The GetIsAll keyword comes
        /// first inside the parentheses, and Right is optional, so empty parentheses are valid
        /// output. When Modifier is set, a window clause follows after a space.
        /// </summary>
        private void WriteTableDeclaration(ExtendedStatement a)
        {
            WriteIdentifier(a.Left);
            PrintOpenParenthesis();
            if (a.GetIsAll())
            {
                KeywordSpace(StringResolver.GetString(-322481191));
            }

            if (a.Right != null)
            {
                WriteExpression(a.Right);
            }

            PrintCloseParenthesis();
            if (a.Modifier != null)
            {
                Space();
                WriteOverClause(a.Modifier);
            }
        }

        /// <summary>
        /// Writes the keyword with an empty pair of parentheses. A window clause follows only when
        /// Body is set; otherwise the output ends at the closing parenthesis.
        /// </summary>
        private void WriteAssignmentOrArgument(string keyword, SingleBodyStatement a)
        {
            Keyword(keyword);
            PrintOpenParenthesis();
            PrintCloseParenthesis();
            if (a.Body != null)
            {
                Space();
                WriteOverClause(a.Body);
            }
        }

        /// <summary>
        /// Writes Header, then each entry preceded by a separator, so the separator appears between
        /// items and never after the last. With no entries, only Header is written.
        /// </summary>
        private void WriteTryExpression(ClauseListNode a)
        {
            WriteExpression(a.Header);
            foreach (QueryOptionsNode entry in a.Entries)
            {
                WriteSeparator();
                WriteExpression(entry);
            }
        }

        private void WriteLiteralValue(GenericNode a)
        {
            Out(a.GetName());
        }

        /// <summary>
        /// Wraps the content in two fixed resolved strings. The expression type decides both the
        /// keyword and which operand is used: Function writes LeftOperand as a select clause, while
        /// Date, Time and TimeStamp write RightOperand as a quoted literal. Any other type throws
        /// before the closing string is written.
        /// </summary>
        private void WriteCastExpression(OdbcExpressionNode a)
        {
            Out(StringResolver.GetString(-322481208));
            switch (a.GetExpressionType())
            {
            case Parser.TSQL.Base.OdbcExpressionType.Function:
                KeywordSpace(StringResolver.GetString(-322481216));
                WriteSelectClause(a.LeftOperand);
                break;
            case Parser.TSQL.Base.OdbcExpressionType.Date:
                KeywordSpace(StringResolver.GetString(-322481159));
                WriteDateLiteral(a.RightOperand);
                break;
            case Parser.TSQL.Base.OdbcExpressionType.Time:
                KeywordSpace(StringResolver.GetString(-322438212));
                WriteDateLiteral(a.RightOperand);
                break;
            case Parser.TSQL.Base.OdbcExpressionType.TimeStamp:
                KeywordSpace(StringResolver.GetString(-322481167));
                WriteDateLiteral(a.RightOperand);
                break;
            default:
                throw new System.ArgumentOutOfRangeException();
            }

            Out(StringResolver.GetString(-322508940));
        }

        /// <summary>
        /// The whitespace trim comes before the closing parenthesis, so whatever the inner writer
        /// leaves at the end and the trim removes ends up outside the parenthesis.
        /// </summary>
        private void WriteParenthesizedQuery(DelegatingExpression a)
        {
            PrintOpenParenthesis();
            WriteExpression(a.Inner6);
            TrimWhiteSpace();
            PrintCloseParenthesis();
        }

        /// <summary>
        /// Not reached from WriteExpression's dispatch, so it writes no automatic alias. Standard
        /// writes Value, then an optional Prefix identifier after a keyword, then a second keyword
        /// followed by Target or DataType. Target wins when both are set. VarOperation writes Name,
        /// the assignment operator, then Value. Any other kind throws.
        /// </summary>
        private void WriteColumnDefinition(AssignmentNode2 a)
        {
            switch (a.GetColumnKind())
            {
            case Parser.TSQL.Base.ColumnExpressionType.Standard:
                WriteExpression(a.Value);
                if (a.Prefix != null)
                {
                    KeywordSpace(StringResolver.GetString(-322479418));
                    WriteIdentifier(a.Prefix);
                }

                // The second keyword is written once, if either field is set. Only one of the two
                // values follows it, Target first.
                if (a.Target != null || a.DataType != null)
                {
                    Space();
                    KeywordSpace(StringResolver.GetString(-322467819));
                    if (a.Target != null)
                    {
                        WriteIdentifier(a.Target);
                    }
                    else
                    {
                        WriteDateLiteral(a.DataType);
                    }
                }

                break;
            case Parser.TSQL.Base.ColumnExpressionType.VarOperation:
                WriteIdentifier(a.Name);
                PrintAssignmentOperator(a.GetOperatorKind());
                WriteExpression(a.Value);
                break;
            default:
                throw new System.ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a keyword with two or three comma-separated parts; ThirdPart is optional. When
        /// there are no clauses and no Tail, it writes only the optional Options name after the
        /// closing parenthesis and returns, so the new line and the keyword below are written only
        /// when something follows them.
        /// </summary>
        private void WriteMergeStatement(MultiPartNode a)
        {
            KeywordSpace(StringResolver.GetString(-322443307));
            PrintOpenParenthesis();
            WriteExpression(a.FirstPart);
            CommaSpace();
            WriteExpression(a.SecondPart);
            if (a.ThirdPart != null)
            {
                CommaSpace();
                WriteExpression(a.ThirdPart);
            }

            PrintCloseParenthesis();
            if (a.Clauses.Count == 0 && a.Tail == null)
            {
                if (a.Options != null)
                {
                    Space();
                    KeywordSpace(StringResolver.GetString(-322467819));
                    WriteIdentifier(a.Options);
                }

                return;
            }

            NewLine();
            KeywordSpace(StringResolver.GetString(-322467341));
            // Tail and Clauses are alternatives: if Tail is set, Clauses is not written at all,
            // even when it has entries.
            if (a.Tail != null)
            {
                WriteColumnReference(a.Tail);
            }
            else
            {
                PrintOpenParenthesis();
                WriteIndentStart();
                // Each clause is followed by an indented line break, including the last one,
                // before the trim call and the indent end.
                foreach (ExpressionQuadNode clause in a.Clauses)
                {
                    WriteMergeWhenClause(clause);
                    PrintIndentedLine();
                }

                PrintTrimToRememberedPosition();
                WriteIndentEnd();
                PrintCloseParenthesis();
            }

            // Options is written as an identifier after the keyword that WriteColumnDefinition and
            // WriteDerivedTable also use before a trailing name.
            if (a.Options != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467819));
                WriteIdentifier(a.Options);
            }
        }

        /// <summary>
        /// Writes FirstOperand and a space, then the Separator part through WriteConstraintClause.
        /// Trailer and SecondOperand are each optional and each is preceded by a space when
        /// present; SecondOperand also gets the alias keyword.
        /// </summary>
        private void WriteMergeWhenClause(ExpressionQuadNode a)
        {
            WriteIdentifier(a.FirstOperand);
            Space();
            WriteConstraintClause(a.Separator);
            if (a.Trailer != null)
            {
                Space();
                WriteExpression(a.Trailer);
            }

            if (a.SecondOperand != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                WriteIdentifier(a.SecondOperand);
            }
        }

        /// <summary>
        /// The switch has no default branch, so a percentile type other than the two handled writes
        /// no leading keyword and carries on without throwing. Value is always written in
        /// parentheses. The ordering column goes through PrintConstraintEntry. The second keyword
        /// and its parentheses are always written, and they stay empty when Partition is null.
        /// </summary>
        private void WritePercentileFunction(PercentileFunction a)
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

            PrintOpenParenthesis();
            WriteExpression(a.Value);
            PrintCloseParenthesis();
            // The indent opened here is closed by WriteTrimmedIndentEnd at the end, so the two
            // trailing parts sit inside one indented block.
            WriteIndentStart();
            KeywordSpace(StringResolver.GetString(-322481178));
            PrintOpenParenthesis();
            PrintConstraintEntry(a.Order);
            PrintCloseParenthesis();
            NewLine();
            KeywordSpace(StringResolver.GetString(-322481387));
            PrintOpenParenthesis();
            if (a.Partition != null)
            {
                WriteColumnList(a.Partition);
            }

            PrintCloseParenthesis();
            WriteTrimmedIndentEnd();
        }

        /// <summary>
        /// Writes the keyword and an opening parenthesis, then three optional parts in a fixed
        /// order: Source as a column list, Condition as an ordering clause, and Alias as a row or
        /// range frame. All three may be null, which gives empty parentheses.
        /// </summary>
        private void WriteOverClause(FourPartNode a)
        {
            KeywordSpace(StringResolver.GetString(-322481387));
            PrintOpenParenthesis();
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

                PrintOrderByClause(a.Condition, true);
            }

            if (a.Alias != null)
            {
                Space();
                WriteRowRangeClause(a.Alias);
            }

            PrintCloseParenthesis();
        }

        /// <summary>
        /// Writes the frame keyword for Range or Rows, then the extent. Any other type throws
        /// before the extent is written.
        /// </summary>
        private void WriteRowRangeClause(RowRangeClause a)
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
        /// Between reads End, a pair of bounds, and Preceding reads Start, a single bound. The
        /// other field is not used in either case, and any other type throws.
        /// </summary>
        private void WriteWindowFrameExtent(WindowFrameExtent a)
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
        /// Uses the same resolved strings that WriteBetweenPredicate uses and that WriteOperator
        /// writes for And. The two bounds go on either side of the connecting keyword, which has a
        /// space on both sides.
        /// </summary>
        private void WriteBetweenWindowFrame(TwoOperandNode a)
        {
            KeywordSpace(StringResolver.GetString(-322481359));
            WriteWindowFrameBound(a.First);
            KeywordSpaceBoth(StringResolver.GetString(-322467795));
            WriteWindowFrameBound(a.Second);
        }

        /// <summary>
        /// Fixed bounds write a single keyword. The two value cases write Offset first and then a
        /// keyword with a space before it, so the number comes before the direction word. Any other
        /// bound type throws.
        /// </summary>
        private void WriteWindowFrameBound(WindowFrameBound a)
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
                WriteIntervalLiteral(a.Offset);
                KeywordSpaceBefore(StringResolver.GetString(-322481297));
                return;
            case Parser.TSQL.Base.WindowFrameBoundType.ValueFollowing:
                WriteIntervalLiteral(a.Offset);
                KeywordSpaceBefore(StringResolver.GetString(-322481505));
                return;
            case Parser.TSQL.Base.WindowFrameBoundType.CurrentRow:
                Keyword(StringResolver.GetString(-322481521));
                return;
            default:
                throw new System.ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Handles a frame with one bound and reuses the same strings as the matching cases of
        /// WriteWindowFrameBound. Unbounded and CurrentRow write one keyword, and Value writes
        /// Bound followed by the keyword.
        /// </summary>
        private void WritePrecedingWindowFrame(WindowFrameBoundNode a)
        {
            switch (a.GetWindowFrameType())
            {
            case Parser.TSQL.Base.WindowFramePrecedingType.Unbounded:
                Keyword(StringResolver.GetString(-322481373));
                return;
            case Parser.TSQL.Base.WindowFramePrecedingType.Value:
                WriteIntervalLiteral(a.Bound);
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
        /// Writes two keywords, then the items. Every item, including the last, is followed by
        /// ListCommaSpace, so the final separator is already written when the trim call runs.
        /// </summary>
        private void WriteColumnList(ExpressionList2 a)
        {
            KeywordSpace(StringResolver.GetString(-322481475));
            KeywordSpace(StringResolver.GetString(-322481896));
            foreach (SqlExpression item in a.Items)
            {
                WriteExpression(item);
                ListCommaSpace();
            }

            PrintTrimToRememberedPosition();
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
        /// The derived table type picks which of Part1 through Part6 is written inside the
        /// parentheses; the other parts are ignored. An unknown type throws after the opening
        /// parenthesis has already been written.
        /// </summary>
        private void WriteDerivedTable(DerivedTableNode a)
        {
            PrintOpenParenthesis();
            switch (a.GetDerivedTableType())
            {
            case Parser.TSQL.Base.DerivedTableType.Subquery:
                WriteSubquery(a.Part1);
                break;
            case Parser.TSQL.Base.DerivedTableType.Values:
                WriteValuesClause(a.Part2);
                break;
            case Parser.TSQL.Base.DerivedTableType.Merge:
                PrintCreateTriggerBody(a.Part3);
                break;
            case Parser.TSQL.Base.DerivedTableType.Update:
                PrintUpdateStatement(a.Part4);
                break;
            case Parser.TSQL.Base.DerivedTableType.Insert:
                WriteCreateIndex(a.Part5);
                break;
            case Parser.TSQL.Base.DerivedTableType.Delete:
                WriteCreateStatistics(a.Part6);
                break;
            default:
                throw new System.ArgumentOutOfRangeException();
            }

            PrintCloseParenthesis();
            // With no Part7 name, the method stops here, so Items is never written without a name
            // before it.
            if (a.Part7 == null)
            {
                return;
            }

            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            WriteIdentifier(a.Part7);
            // Items is written only when it has entries, and the call passes true where
            // WriteValuesClause passes false for its rows.
            if (a.Items.Any)
            {
                this.PrintCommaSeparatedList<SimpleName>(a.Items, new System.Action<SimpleName>(WriteIdentifier), true);
            }
        }

        /// <summary>
        /// Writes Body, then an optional ordering clause (flag false, where WriteOverClause passes
        /// true). An optional Modifier follows on a new line.
        /// </summary>
        private void WriteSubquery(QueryExpressionNode a)
        {
            WriteQueryStatement(a.Body);
            if (a.Clause != null)
            {
                PrintOrderByClause(a.Clause, false);
            }

            if (a.Modifier != null)
            {
                NewLine();
                PrintForClause(a.Modifier);
            }
        }

        /// <summary>
        /// Rows are written inside an indented block. The outer list of rows is written with flag
        /// false and each row's values with flag true.
        /// </summary>
        private void WriteValuesClause(EntryListNode3 a)
        {
            KeywordSpace(StringResolver.GetString(-322466935));
            WriteIndentStart();
            this.PrintCommaSeparatedList<OwnedEntriesNode>(a.Entries, new System.Action<OwnedEntriesNode>(WriteValuesRow), false);
            WriteIndentEnd();
        }

        private void WriteValuesRow(OwnedEntriesNode a)
        {
            this.PrintCommaSeparatedList<SqlExpression>(a.Entries, new System.Action<SqlExpression>(WriteExpression), true);
        }

        private void WriteDefaultValue(RealLiteral2 a)
        {
            Out(a.GetName());
        }

        private void WriteFunctionCall(NamedNode3 a)
        {
            Out(a.GetName());
        }

        /// <summary>
        /// Each qualifier prefix is written together with its trailing separator only when it is
        /// present. For example, with only SchemaIdentifier and ObjectIdentifier set, the output is
        /// the schema name, one separator and the object name, with no leading separators.
        /// ObjectIdentifier is always written.
        /// </summary>
        private void WriteColumnReference(FullyQualifiedNameNode a)
        {
            if (a.ServerIdentifier != null)
            {
                WriteIdentifier(a.ServerIdentifier);
                WriteSeparator();
            }

            if (a.DatabaseIdentifier != null)
            {
                WriteIdentifier(a.DatabaseIdentifier);
                WriteSeparator();
            }

            if (a.SchemaIdentifier != null)
            {
                WriteIdentifier(a.SchemaIdentifier);
                WriteSeparator();
            }

            WriteIdentifier(a.ObjectIdentifier);
            // The alias here comes from this node's own Inner field. Dispatch through
            // WriteExpression calls WriteExpressionAlias afterwards as well.
            if (a.Inner != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                WriteIdentifier(a.Inner);
            }
        }

        private void WriteColumnReferenceWithSpace(FullyQualifiedNameNode a)
        {
            WriteColumnReference(a);
            Space();
        }

        private void WriteIntervalLiteral(NumericLiteral a)
        {
            Out(a.GetName());
        }

        private void WriteDateLiteral(QuotedStringLiteral a)
        {
            Out(a.GetName());
        }

        /// <summary>
        /// The common alias step for every node type that WriteExpression dispatches: a space, the
        /// alias keyword and the Inner identifier, or nothing when Inner is null.
        /// </summary>
        private void WriteExpressionAlias(SqlExpression a)
        {
            if (a.Inner == null)
            {
                return;
            }

            Space();
            KeywordSpace(StringResolver.GetString(-322479418));
            WriteIdentifier(a.Inner);
        }

        /// <summary>
        /// Operand is written through WriteConstraintClause. First and Second are written together
        /// whenever either one is set; if only one is set, the other reaches WriteExpression as
        /// null and prints that method's null keyword.
        /// </summary>
        private void WriteOrderByItem(IdentityFunction2 a)
        {
            KeywordSpace(StringResolver.GetString(-322443997));
            PrintOpenParenthesis();
            WriteConstraintClause(a.Operand);
            if (a.Second != null || a.First != null)
            {
                CommaSpace();
                WriteExpression(a.First);
                CommaSpace();
                WriteExpression(a.Second);
            }

            PrintCloseParenthesis();
        }

        /// <summary>
        /// Writes a fixed keyword, then Inner7 as a qualified name inside parentheses.
        /// </summary>
        private void WriteNewExpression(WrappedNode5 a)
        {
            Keyword(StringResolver.GetString(-322447140));
            PrintOpenParenthesis();
            WriteColumnReference(a.Inner7);
            PrintCloseParenthesis();
        }

        /// <summary>
        /// Writes a two-argument call form: a fixed keyword, then both operands, comma-separated,
        /// inside parentheses. WriteObjectExpression has the same shape with a different keyword.
        /// </summary>
        private void WriteNotPredicate(BinaryOperatorNode a)
        {
            Keyword(StringResolver.GetString(-322439126));
            PrintOpenParenthesis();
            WriteExpression(a.LeftOperand);
            CommaSpace();
            WriteExpression(a.RightOperand);
            PrintCloseParenthesis();
        }

        private void WriteObjectExpression(BinaryTypedNode a)
        {
            Keyword(StringResolver.GetString(-322439062));
            PrintOpenParenthesis();
            WriteExpression(a.LeftTyped);
            CommaSpace();
            WriteExpression(a.RightTyped);
            PrintCloseParenthesis();
        }

        /// <summary>
        /// ElseExpression is written right after the opening keyword. The branch pairs take
        /// WhenExpressions[i] with ThenExpressions[i], so ThenExpressions must have at least as
        /// many entries as WhenExpressions, or indexing throws. OperandExpression comes last, after
        /// its own keyword. Each branch starts on a new line inside the indent that IncreaseIndent
        /// opens and WriteIndentEnd closes.
        /// </summary>
        private void WriteCaseExpression(CaseExpression2 a)
        {
            KeywordSpace(StringResolver.GetString(-322481442));
            WriteExpression(a.ElseExpression);
            IncreaseIndent();
            for (int i = 0; i < a.WhenExpressions.Count; i++)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322481451));
                WriteExpression(a.WhenExpressions[i]);
                Space();
                KeywordSpace(StringResolver.GetString(-322467805));
                WriteExpression(a.ThenExpressions[i]);
            }

            if (a.OperandExpression != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322476457));
                WriteExpression(a.OperandExpression);
            }

            WriteIndentEnd();
            Keyword(StringResolver.GetString(-322466437));
        }

        /// <summary>
        /// Follows the same layout as WriteCaseExpression but has no expression after the opening
        /// keyword. OtherItems must be at least as long as Items. The closing keyword is written
        /// with a trailing space, where WriteCaseExpression writes it without one.
        /// </summary>
        private void WriteSimpleCaseExpression(ClauseListNode4 a)
        {
            KeywordSpace(StringResolver.GetString(-322481442));
            IncreaseIndent();
            for (int i = 0; i < a.Items.Count; i++)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322481451));
                WriteExpression(a.Items[i]);
                Space();
                KeywordSpace(StringResolver.GetString(-322467805));
                WriteExpression(a.OtherItems[i]);
            }

            if (a.LeadItem != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322476457));
                WriteExpression(a.LeadItem);
            }

            WriteIndentEnd();
            KeywordSpace(StringResolver.GetString(-322466437));
        }

        /// <summary>
        /// The sign strings for Positive and Negative are the same resolved strings that
        /// WriteOperator writes for Addition and Subtraction.
        /// </summary>
        private void WriteUnaryExpression(UnaryExpression3 a)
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

        /// <summary>
        /// Writes a keyword, then the subquery inside parentheses; the body comes from Inner2.
        /// </summary>
        private void WriteParenthesizedSubquery(WrappedNode2 a)
        {
            KeywordSpace(StringResolver.GetString(-322481416));
            PrintOpenParenthesis();
            WriteSubquery(a.Inner2);
            PrintCloseParenthesis();
        }

        private void WriteParameterReference(NamedLiteral a)
        {
            Out(a.GetName());
        }

        /// <summary>
        /// The operand needs level 30, so Or (10) and And (20) operands are wrapped, while
        /// comparisons and predicates (40) are not. For example, a negated And prints the keyword
        /// and then the And expression inside the delimiters.
        /// </summary>
        private void WriteNotExpression(WrapperNode10 a)
        {
            KeywordSpace(StringResolver.GetString(-322471111));
            WriteWithPrecedence(a.Inner5, 30);
        }

        /// <summary>
        /// Selector goes through WriteConstraintClause. WhenValue is always written and ElseValue
        /// only when set. The optional Inner alias follows the closing parenthesis.
        /// </summary>
        private void WriteCollateClause(PredicateExpression a)
        {
            Keyword(StringResolver.GetString(-322561600));
            PrintOpenParenthesis();
            WriteConstraintClause(a.Selector);
            CommaSpace();
            WriteExpression(a.WhenValue);
            if (a.ElseValue != null)
            {
                CommaSpace();
                WriteExpression(a.ElseValue);
            }

            PrintCloseParenthesis();
            if (a.Inner != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                WriteIdentifier(a.Inner);
            }
        }

        /// <summary>
        /// Writes the keyword, Key, a second keyword, and then Value through WriteConstraintClause,
        /// all in parentheses, followed by an optional Inner alias. WriteOutClause, WriteSetClause
        /// and WriteSqlAssignment use the same layout with other fields.
        /// </summary>
        private void WriteForClause(TypedPairNode a)
        {
            Keyword(StringResolver.GetString(-322561486));
            PrintOpenParenthesis();
            WriteExpression(a.Key);
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            WriteConstraintClause(a.Value);
            PrintCloseParenthesis();
            if (a.Inner != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                WriteIdentifier(a.Inner);
            }
        }

        private void WriteOutClause(HeadBodyNode a)
        {
            Keyword(StringResolver.GetString(-322561569));
            PrintOpenParenthesis();
            WriteExpression(a.Head);
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            WriteConstraintClause(a.Body);
            PrintCloseParenthesis();
            if (a.Inner != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                WriteIdentifier(a.Inner);
            }
        }

        private void WriteSetClause(HeadMiddleTailNode a)
        {
            Keyword(StringResolver.GetString(-322443282));
            PrintOpenParenthesis();
            WriteExpression(a.Head);
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            WriteConstraintClause(a.Middle);
            PrintCloseParenthesis();
            // The test reads Tail, but the identifier written after the keyword is Inner.
            if (a.Tail != null)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467830));
                WriteIdentifier(a.Inner);
            }
        }

        private void WriteSqlAssignment(JoinClause a)
        {
            Keyword(StringResolver.GetString(-322446995));
            PrintOpenParenthesis();
            WriteExpression(a.Source);
            Space();
            KeywordSpace(StringResolver.GetString(-322467819));
            WriteConstraintClause(a.JoinedTable);
            PrintCloseParenthesis();
            // The test reads JoinCondition, but the identifier written after the keyword is Inner.
            if (a.JoinCondition != null)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467830));
                WriteIdentifier(a.Inner);
            }
        }

        /// <summary>
        /// Writes up to three arguments. First and Second each may carry an alias (Third and
        /// Fourth) right after them, before the next comma, and Fifth is an optional third
        /// argument.
        /// </summary>
        private void WriteConvertExpression(ChildFiveNode a)
        {
            Keyword(StringResolver.GetString(-322439110));
            PrintOpenParenthesis();
            WriteExpression(a.First);
            if (a.Third != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                WriteIdentifier(a.Third);
            }

            CommaSpace();
            WriteExpression(a.Second);
            if (a.Fourth != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                WriteIdentifier(a.Fourth);
            }

            if (a.Fifth != null)
            {
                CommaSpace();
                WriteExpression(a.Fifth);
            }

            PrintCloseParenthesis();
        }

        /// <summary>
        /// The operand needs level 41, so a comparison (40) is wrapped but a bitwise expression
        /// (45) is not. Two keywords follow, with the negation keyword between them when IsNegated
        /// is true. The last keyword is the same resolved string that WriteNullLiteral writes.
        /// </summary>
        private void WriteLikePredicate(NotExpression2 a)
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

        /// <summary>
        /// Left is written without a precedence check, followed by the optional negation keyword,
        /// the predicate keyword and an opening parenthesis. Inside, the Operator subquery and the
        /// Operands list are independent, so both are written, back to back, when both are set.
        /// </summary>
        private void WriteExistsPredicate(NegatableConditionNode a)
        {
            WriteExpression(a.Left);
            Space();
            if (a.IsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322471111));
            }

            KeywordSpace(StringResolver.GetString(-322481657));
            PrintOpenParenthesis();
            if (a.Operator != null)
            {
                WriteSubquery(a.Operator);
            }

            // Each operand is followed by ListCommaSpace, and TrimToPosition runs only on this
            // path. The whitespace trim below runs in every case, before the closing parenthesis.
            if (a.Operands.Any)
            {
                foreach (SqlExpression operand in a.Operands)
                {
                    WriteExpression(operand);
                    ListCommaSpace();
                }

                TrimToPosition();
            }

            TrimWhiteSpace();
            PrintCloseParenthesis();
        }

        /// <summary>
        /// All three operands need level 41, so a comparison or a predicate in any position is
        /// wrapped. This keeps the connecting keyword, which is the same string WriteOperator
        /// writes for And, from being read as part of an operand.
        /// </summary>
        private void WriteBetweenPredicate(TernaryExpression a)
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
        /// Only the left operand is checked against level 41. The right operand goes straight to
        /// WriteExpression, so any wrapping it needs must come from its own node type's writer.
        /// </summary>
        private void WriteInPredicate(BinaryPredicateNode a)
        {
            WriteWithPrecedence(a.LeftOperand, 41);
            Space();
            if (a.GetIsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322471111));
            }

            KeywordSpace(StringResolver.GetString(-322481604));
            WriteExpression(a.RightOperand);
        }

        private void WriteStarSelection(SimpleNode a)
        {
            Out(StringResolver.GetString(-322476199));
        }

        private void WriteNullLiteral(EmptyTypedNode a)
        {
            Out(StringResolver.GetString(-322465068));
        }

        /// <summary>
        /// Operand is written without a precedence check. The quantifier keyword has a space on
        /// both sides, and the subquery goes inside parentheses. Any other comparison type throws
        /// after Operand has already been written.
        /// </summary>
        private void WriteQuantifiedComparison(QuantifiedComparison a)
        {
            WriteExpression(a.Operand);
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

            PrintOpenParenthesis();
            WriteExpression(a.Subquery);
            PrintCloseParenthesis();
        }

        /// <summary>
        /// When deferred, an optional Value identifier and a fixed string come first.
        /// WriteSelectTop may add a qualified name, and the options follow as a comma-separated
        /// list. All of these run in the deferred case too.
        /// </summary>
        private void WriteSelectClause(QueryOptionsNode a)
        {
            if (a.GetIsDeferred())
            {
                if (a.Value != null)
                {
                    WriteIdentifier(a.Value);
                }

                Out(StringResolver.GetString(-322508489));
            }

            WriteSelectTop(a);
            this.PrintCommaSeparatedList<WrappedNode6>(a.Options, new System.Action<WrappedNode6>(WriteSelectItem), true);
        }

        /// <summary>
        /// Writes the same keyword that WriteTableDeclaration writes for GetIsAll before the
        /// operand, when IsNegated is true.
        /// </summary>
        private void WriteSelectItem(WrappedNode6 a)
        {
            if (a.IsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322481191));
            }

            WriteExpression(a.Operand);
        }

        /// <summary>
        /// Writes the keyword with Operand in parentheses, then a window clause when Body is set.
        /// </summary>
        private void WriteTableHint(WrappedOperandNode a)
        {
            Keyword(StringResolver.GetString(-322438034));
            PrintOpenParenthesis();
            WriteExpression(a.Operand);
            PrintCloseParenthesis();
            if (a.Body != null)
            {
                Space();
                WriteOverClause(a.Body);
            }
        }

        /// <summary>
        /// Source goes through WriteConstraintClause, then Left, then an optional Right,
        /// comma-separated inside parentheses.
        /// </summary>
        private void WriteRefExpression(TryConvertFunction a)
        {
            Keyword(StringResolver.GetString(-322567173));
            PrintOpenParenthesis();
            WriteConstraintClause(a.Source);
            CommaSpace();
            WriteExpression(a.Left);
            if (a.Right != null)
            {
                CommaSpace();
                WriteExpression(a.Right);
            }

            PrintCloseParenthesis();
        }

        /// <summary>
        /// Writes Name only when it is set; otherwise nothing is written.
        /// </summary>
        private void WriteSelectTop(QueryOptionsNode a)
        {
            if (a.Name != null)
            {
                WriteColumnReference(a.Name);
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
        /// Wraps the child in the two delimiter strings only when its level is strictly below the
        /// level required. A null child skips the check and reaches WriteExpression's null case.
        /// </summary>
        internal void WriteWithPrecedence(SqlExpression a, int precedence)
        {
            if (a != null && GetExpressionPrecedence(a) < precedence)
            {
                Out(StringResolver.GetString(-322502792));
                WriteExpression(a);
                Out(StringResolver.GetString(-322502800));
                return;
            }

            WriteExpression(a);
        }

        /// <summary>
        /// The left operand needs the operator's own level and the right one level higher, which
        /// keeps left-associative chains unwrapped and marks right-nested ones. For subtraction
        /// (50), (a - b) - c has a left child at 50, which is not below 50, so it prints without
        /// delimiters. a - (b - c) has a right child at 50, which is below 51, so it keeps them.
        /// For a * (b + c), the sum at 50 is below 61 and gets wrapped.
        /// </summary>
        private void WriteBinaryExpression(BinaryExpression2 a)
        {
            int precedence = GetOperatorPrecedence(a.GetOperatorType());
            WriteWithPrecedence(a.Left, precedence);
            Space();
            WriteOperator(a.GetOperatorType());
            Space();
            WriteWithPrecedence(a.Right, precedence + 1);
        }

        /// <summary>
        /// Writes only the operator symbol; WriteBinaryExpression adds the spaces around it. Any
        /// operator not listed throws with a resolved message.
        /// </summary>
        private void WriteOperator(Parser.TSQL.Base.OperatorType a)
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
        /// Either a nested statement is written recursively inside parentheses, optionally followed
        /// by a separator and its OrderBy select clause, or the plain Query is written. Each
        /// combining clause then adds a line break, its join type, another line break, and its
        /// subquery, so the result is a chain of queries.
        /// </summary>
        private void WriteQueryStatement(QueryExpression2 a)
        {
            if (a.Inner4 != null)
            {
                PrintOpenParenthesis();
                WriteQueryStatement(a.Inner4);
                PrintCloseParenthesis();
                if (a.OrderBy != null)
                {
                    WriteSeparator();
                    WriteSelectClause(a.OrderBy);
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
                    WriteSubquery(clause.Source);
                }
            }
        }

        /// <summary>
        /// Writes the option keyword, then each option comma-separated. Hint writes SecondChild as
        /// a query hint, and Label writes a keyword, an equals sign and the FirstChild literal. Any
        /// other option type throws partway through the list.
        /// </summary>
        private void WriteOptionClause(Parser.TSQL.Base.Ast.OptionClause a)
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
                    WriteDateLiteral(option.FirstChild);
                    return;
                default:
                    throw new System.ArgumentOutOfRangeException();
                }
            }), true);
        }
    }
}
