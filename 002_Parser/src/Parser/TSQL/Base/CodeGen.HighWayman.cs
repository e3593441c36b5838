/*
 * Writes SQL text for window functions and their OVER clauses, frame extents, derived tables,
 * VALUES rows, multi-part names, CASE expressions, predicates, binary operators, set operators and
 * OPTION hints. Each writer appends keywords, identifiers and punctuation to the shared output
 * through helpers such as Keyword, KeywordSpace, PrintNode and PrintOpenParen. Most writers follow
 * the node's shape: a leading keyword, a parenthesized argument list, then optional trailing parts
 * written only when the matching child is non-null. Operator and predicate writers send every
 * operand through WriteOperand, which compares numeric precedences and adds parentheses only where
 * a lower-binding child would otherwise be read differently. Query expressions recurse between
 * WriteFromClause and WriteQuerySpecification, so nested and chained set operations keep their
 * grouping, and unknown enum values in the dispatching switches throw ArgumentOutOfRangeException.
 */
using System;

namespace Parser.TSQL.Base
{
    public partial class StringOutput : Parser.Base.BaseStringOutput
    {
        /// <summary>
        /// Writes the keyword and a parenthesized list of two or three arguments, then an optional
        /// trailing section. The section is skipped entirely when Clauses is empty and Tail is
        /// null, and then only Options is written when it is set. When Tail is set it
        /// wins and is written as a multi-part name, so any Clauses are ignored; otherwise the
        /// Clauses are written as an indented, parenthesized list.
        /// </summary>
        private void WriteLeadLagFunction(MultiPartNode node)
        {
            KeywordSpace(StringResolver.GetString(-322443307));
            
            PrintOpenParen();
            
            PrintNode(node.FirstPart);
            
            CommaSpace();
            
            PrintNode(node.SecondPart);
            
            // ThirdPart is optional; FirstPart and SecondPart are always written, with no null
            // check.
            if (node.ThirdPart != null)
            {
                CommaSpace();
                
                PrintNode(node.ThirdPart);
            }
            
            PrintCloseParen();
            
            if (node.Clauses.Count == 0 && node.Tail == null)
            {
                if (node.Options != null)
                {
                    Space();
                    KeywordSpace(StringResolver.GetString(-322467819));
                    PrintIdentifier(node.Options);
                }
                return;
            }
            
            NewLine();
            
            KeywordSpace(StringResolver.GetString(-322467341));
            
            if (node.Tail != null)
            {
                WriteMultiPartName(node.Tail);
            }
            else
            {
                PrintOpenParen();
                
                BeginIndentedBlock();
                
                // Each clause is followed by a list separator and line break, the last one included;
                // TrimPosition then runs once on what that final break left, before the indented
                // block is closed.
                foreach (ExpressionQuadNode clause in node.Clauses)
                {
                    WriteOrderedItem(clause);
                    
                    PrintStatementBreak();
                }
                
                TrimPosition();
                
                EndIndentedBlock();
                
                PrintCloseParen();
            }
            
            // Options is appended after either form of the section, separated from it by a space.
            if (node.Options != null)
            {
                Space();
                
                KeywordSpace(StringResolver.GetString(-322467819));
                
                PrintIdentifier(node.Options);
            }
        }
        
        /// <summary>
        /// Writes an identifier, a space and a data type, then an optional Trailer node and an
        /// optional second identifier after AS. A null SecondOperand ends the item right after
        /// the type or trailer, with no trailing space added.
        /// </summary>
        private void WriteOrderedItem(ExpressionQuadNode item)
        {
            PrintIdentifier(item.FirstOperand);
            
            Space();
            
            PrintDataType(item.Separator);
            
            if (item.Trailer != null)
            {
                Space();
                
                PrintNode(item.Trailer);
            }
            
            if (item.SecondOperand == null)
            {
                return;
            }
            
            Space();
            
            KeywordSpace(StringResolver.GetString(-322479418));
            
            PrintIdentifier(item.SecondOperand);
        }
        
        /// <summary>
        /// The argument list is always empty; the only variable part is the optional OVER
        /// specification written by WriteFunctionOptions from Inner3.
        /// </summary>
        private void WriteIdentityClause(ParenthesizedNode2 node)
        {
            Keyword(nameof(TokenId.Percent_Rank));
            
            PrintOpenParen();
            
            PrintCloseParen();
            
            if (node.Inner3 != null)
            {
                WriteFunctionOptions(node.Inner3);
            }
        }
        
        /// <summary>
        /// Writes PERCENTILE_CONT or PERCENTILE_DISC with the single Value argument, then an
        /// indented section holding two parenthesized groups on separate lines. The first group,
        /// after WITHIN GROUP, comes from Order through WriteAliasedExpression, and the second,
        /// after OVER, from the optional Partition through WritePartitionClause. EndBlockTrimTab
        /// closes the indented block opened before WITHIN GROUP, so the two calls must stay paired.
        /// </summary>
        private void WritePercentileFunction(PercentileFunction function)
        {
            switch (function.GetPercentileType())
            {
                case PercentileFunctionType.PercentileCont:
                    KeywordSpace("PERCENTILE_CONT");
                    break;
                case PercentileFunctionType.PercentileDisc:
                    KeywordSpace("PERCENTILE_DISC");
                    break;
            }
            
            PrintOpenParen();
            
            PrintNode(function.Value);
            
            PrintCloseParen();
            
            BeginIndentedBlock();
            
            KeywordSpace(StringResolver.GetString(-322481178));
            
            PrintOpenParen();
            
            KeywordSpace(StringResolver.GetString(-322482161));
            
            WriteAliasedExpression(function.Order);
            
            PrintCloseParen();
            
            NewLine();
            
            KeywordSpace(StringResolver.GetString(-322481387));
            
            PrintOpenParen();
            
            // When Partition is null the second group is written as an empty pair of parentheses.
            if (function.Partition != null)
            {
                WritePartitionClause(function.Partition);
            }
            
            PrintCloseParen();
            
            EndBlockTrimTab();
        }
        
        /// <summary>
        /// Writes OVER followed either by a window name or by a parenthesized specification. A
        /// non-null Target short-circuits: only the name is written, and Source, Condition and
        /// Alias are ignored. Otherwise up to three parts appear in this order: Source as a PARTITION
        /// BY list via WritePartitionClause, Condition via PrintTableVariableDeclaration, and Alias
        /// as the frame via WriteWindowFrameUnits. With all three null, only an empty pair of
        /// parentheses follows OVER.
        /// </summary>
        private void WriteFunctionOptions(FourPartNode options)
        {
            KeywordSpace("OVER");
            
            if (options.Target != null)
            {
                PrintIdentifier(options.Target);
                
                return;
            }
            
            PrintOpenParen();
            
            if (options.Source != null)
            {
                WritePartitionClause(options.Source);
            }
            
            if (options.Condition != null)
            {
                // EndsWithChar('(') is true only when Source wrote nothing, so Condition sits
                // directly against the open parenthesis; after a Source list a space separates the
                // two.
                if (!EndsWithChar('('))
                {
                    Space();
                }
                
                PrintTableVariableDeclaration(options.Condition, true);
            }
            
            if (options.Alias != null)
            {
                Space();
                
                WriteWindowFrameUnits(options.Alias);
            }
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Writes WINDOW and then each entry through WriteSortSpecification. The first flag puts a
        /// bare comma, with no following space, before every entry except the first. An empty
        /// Entries list leaves only the keyword.
        /// </summary>
        private void WriteSortSpecifications(EntryListNode2 list)
        {
            KeywordSpace(nameof(TokenId.Window));
            
            var first = true;
            
            foreach (ColumnDefinitionNode mixedCollation in list.Entries)
            {
                if (!first)
                {
                    Out(",");
                }
                
                first = false;
                
                WriteSortSpecification(mixedCollation);
            }
        }
        
        /// <summary>
        /// Follows the same layout as WriteFunctionOptions for a column entry: an optional
        /// ColumnName, AS padded on both sides, then a parenthesized group built from DataType,
        /// Collation and DefaultValue in that order. The same EndsWithChar test keeps Collation
        /// flush against the open parenthesis when DataType is absent.
        /// </summary>
        private void WriteSortSpecification(ColumnDefinitionNode specification)
        {
            if (specification.ColumnName != null)
            {
                PrintIdentifier(specification.ColumnName);
            }
            
            KeywordSpaceBoth(StringResolver.GetString(-322479418));
            
            PrintOpenParen();
            
            if (specification.DataType != null)
            {
                WritePartitionClause(specification.DataType);
            }
            
            if (specification.Collation != null)
            {
                if (!EndsWithChar('('))
                {
                    Space();
                }
                
                PrintTableVariableDeclaration(specification.Collation, true);
            }
            
            if (specification.DefaultValue != null)
            {
                Space();
                
                WriteWindowFrameUnits(specification.DefaultValue);
            }
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Writes the frame unit keyword and then the extent from BoundValue; any unit other than
        /// Range or Rows throws before anything is written.
        /// </summary>
        private void WriteWindowFrameUnits(RowRangeClause clause)
        {
            switch (clause.GetRangeType())
            {
                case RowRangeClauseType.Range:
                    KeywordSpace("RANGE");
                    break;
                case RowRangeClauseType.Rows:
                    KeywordSpace("ROWS");
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            
            WriteWindowFrameExtent(clause.BoundValue);
        }
        
        /// <summary>
        /// Dispatches on the extent shape: Between reads its pair of bounds from End, while the
        /// single-bound Preceding form reads Start. Other extent types throw.
        /// </summary>
        private void WriteWindowFrameExtent(WindowFrameExtent extent)
        {
            switch (extent.GetExtentType())
            {
                case WindowFrameExtentType.Between:
                    WriteWindowFrameBetween(extent.End);
                    break;
                case WindowFrameExtentType.Preceding:
                    WriteWindowFramePreceding(extent.Start);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        
        /// <summary>
        /// Both bounds come from the same TwoOperandNode, First before AND and Second after it; AND
        /// is written with KeywordSpaceBoth so it stays separated from each bound.
        /// </summary>
        private void WriteWindowFrameBetween(TwoOperandNode between)
        {
            KeywordSpace("BETWEEN");
            
            WriteWindowFrameBound(between.First);
            
            KeywordSpaceBoth("AND");
            
            WriteWindowFrameBound(between.Second);
        }
        
        /// <summary>
        /// Value-based bounds write the Offset number followed by PRECEDING or FOLLOWING with a
        /// space before it, so an offset literal 3 becomes 3 PRECEDING. The other cases write only
        /// UNBOUNDED PRECEDING, UNBOUNDED FOLLOWING or CURRENT ROW and never read Offset. Unknown bound types throw.
        /// </summary>
        private void WriteWindowFrameBound(WindowFrameBound bound)
        {
            switch (bound.GetBoundType())
            {
                case WindowFrameBoundType.UnboundedPreceding:
                    Keyword(StringResolver.GetString(-322481373));
                    break;
                case WindowFrameBoundType.UnboundedFollowing:
                    Keyword(StringResolver.GetString(-322481335));
                    break;
                case WindowFrameBoundType.ValuePreceding:
                    WriteNumericValue(bound.Offset);
                    
                    KeywordSpaceBefore("PRECEDING");
                    break;
                case WindowFrameBoundType.ValueFollowing:
                    WriteNumericValue(bound.Offset);
                    
                    KeywordSpaceBefore("FOLLOWING");
                    break;
                case WindowFrameBoundType.CurrentRow:
                    Keyword(StringResolver.GetString(-322481521));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        
        /// <summary>
        /// Handles the single-bound frame form reached from WriteWindowFrameExtent; only the Value
        /// case reads Bound, writing it as a number followed by PRECEDING after a space.
        /// </summary>
        private void WriteWindowFramePreceding(WindowFrameBoundNode preceding)
        {
            switch (preceding.GetWindowFrameType())
            {
                case WindowFramePrecedingType.Unbounded:
                    Keyword(StringResolver.GetString(-322481373));
                    break;
                case WindowFramePrecedingType.Value:
                    WriteNumericValue(preceding.Bound);
                    
                    KeywordSpaceBefore("PRECEDING");
                    break;
                case WindowFramePrecedingType.CurrentRow:
                    Keyword(StringResolver.GetString(-322481521));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        
        /// <summary>
        /// Writes PARTITION BY and then every expression in Items. Each item, the last included, is
        /// followed by ListCommaSpace, and TrimPosition runs once after the loop on what that last
        /// separator left. This writer is shared by the OVER specification, the percentile function
        /// and the column sort entries.
        /// </summary>
        private void WritePartitionClause(ExpressionList2 list)
        {
            KeywordSpace(StringResolver.GetString(-322481475));
            
            KeywordSpace("BY");
            
            foreach (SqlExpression el in list.Items)
            {
                PrintNode(el);
                
                ListCommaSpace();
            }
            
            TrimPosition();
        }
        
        /// <summary>
        /// Looks only at the last character already in Builder. An empty builder returns false,
        /// which also keeps the index from going to -1.
        /// </summary>
        private bool EndsWithChar(char term)
        {
            if (Builder.Length == 0)
            {
                return false;
            }
            
            var sb = Builder;
            
            return sb[sb.Length - 1] == term;
        }
        
        /// <summary>
        /// Wraps one of six statement or query forms in parentheses, chosen by GetDerivedTableType,
        /// each read from its own PartN property. The alias is optional: with Part7 null the method
        /// returns right after the closing parenthesis, so Items is never written in that case even
        /// if it holds names. When an alias is present, a column name list follows it only if Items
        /// has entries.
        /// </summary>
        private void WriteDerivedTable(DerivedTableNode table)
        {
            PrintOpenParen();
            
            switch (table.GetDerivedTableType())
            {
                case DerivedTableType.Subquery:
                    WriteQuerySpecification(table.Part1);
                    break;
                case DerivedTableType.Values:
                    WriteValuesTable(table.Part2);
                    break;
                case DerivedTableType.Merge:
                    PrintMergeStatement(table.Part3);
                    break;
                case DerivedTableType.Update:
                    PrintCreateFunction(table.Part4);
                    break;
                case DerivedTableType.Insert:
                    PrintCreateIndex(table.Part5);
                    break;
                case DerivedTableType.Delete:
                    PrintCreateView(table.Part6);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            
            PrintCloseParen();
            
            if (table.Part7 == null)
            {
                return;
            }
            
            Space();
            
            KeywordSpace("AS");
            
            PrintIdentifier(table.Part7);
            
            if (table.Items.Any)
            {
                PrintCommaSeparatedList<SimpleName>(table.Items, PrintIdentifier, true);
            }
        }
        
        /// <summary>
        /// Writes the query body through WriteFromClause, then an optional Clause via
        /// PrintTableVariableDeclaration with false as its flag, and last an optional Modifier on
        /// its own line via PrintForClause. WriteFromClause calls back into this method for the
        /// right side of each set operator, so the two methods recurse together.
        /// </summary>
        private void WriteQuerySpecification(QueryExpressionNode query)
        {
            WriteFromClause(query.Body);
            
            if (query.Clause != null)
            {
                PrintTableVariableDeclaration(query.Clause, false);
            }
            
            if (query.Modifier != null)
            {
                NewLine();
                
                PrintForClause(query.Modifier);
            }
        }
        
        /// <summary>
        /// Writes VALUES and the rows inside an indented block. The row list is passed with the
        /// flag false, while each row's entries in WriteValuesRow are passed with true, so the
        /// outer and inner lists differ only in that argument to PrintCommaSeparatedList.
        /// </summary>
        private void WriteValuesTable(EntryListNode3 values)
        {
            KeywordSpace("VALUES");
            
            BeginIndentedBlock();
            
            PrintCommaSeparatedList<OwnedEntriesNode>(values.Entries, WriteValuesRow, false);
            
            EndIndentedBlock();
        }
        
        private void WriteValuesRow(OwnedEntriesNode row)
        {
            PrintCommaSeparatedList<SqlExpression>(row.Entries, PrintNode, true);
        }
        
        /// <summary>
        /// Literal writers such as this one output the node's GetName text unchanged; no quoting or
        /// escaping is added here.
        /// </summary>
        private void WriteBinaryLiteral(RealLiteral2 literal)
        {
            Out(literal.GetName());
        }
        
        private void WriteLiteralValue(NamedNode3 literal)
        {
            Out(literal.GetName());
        }
        
        /// <summary>
        /// Writes up to four name parts from left to right. Server, database and schema are each
        /// optional and each followed by PrintLiteralToken output, while ObjectIdentifier is always
        /// written. With server and schema set but database null, the output is server, token,
        /// schema, token, object, and no token is written for the missing part. An optional Inner
        /// alias follows after AS.
        /// </summary>
        internal void WriteMultiPartName(FullyQualifiedNameNode name)
        {
            if (name.ServerIdentifier != null)
            {
                PrintIdentifier(name.ServerIdentifier);
                
                PrintLiteralToken();
            }
            
            if (name.DatabaseIdentifier != null)
            {
                PrintIdentifier(name.DatabaseIdentifier);
                
                PrintLiteralToken();
            }
            
            if (name.SchemaIdentifier != null)
            {
                PrintIdentifier(name.SchemaIdentifier);
                
                PrintLiteralToken();
            }
            
            PrintIdentifier(name.ObjectIdentifier);
            
            if (name.Inner != null)
            {
                Space();
                
                KeywordSpace(StringResolver.GetString(-322479418));
                
                PrintIdentifier(name.Inner);
            }
        }
        
        /// <summary>
        /// Writes the same text as WriteMultiPartName and then adds one trailing space.
        /// </summary>
        internal void WriteMultiPartNameWithSpace(FullyQualifiedNameNode name)
        {
            WriteMultiPartName(name);
            
            Space();
        }
        
        internal void WriteNumericValue(NumericLiteral literal)
        {
            Out(literal.GetName());
        }
        
        private void WriteIdentifierValue(QuotedStringLiteral literal)
        {
            Out(literal.GetName());
        }
        
        /// <summary>
        /// Writes nothing when Inner is null; otherwise it writes a space, AS and the Inner
        /// alias, the same suffix WriteMultiPartName writes for its own Inner.
        /// </summary>
        private void WriteAliasClause(SqlExpression expression)
        {
            if (expression.Inner == null)
            {
                return;
            }
            
            Space();
            
            KeywordSpace(StringResolver.GetString(-322479418));
            
            PrintIdentifier(expression.Inner);
        }
        
        /// <summary>
        /// The argument list starts with the Operand data type. First and Second are written as a
        /// pair, First then Second, whenever either of them is non-null, so the list has either one
        /// argument or three.
        /// </summary>
        private void WriteCreateSequenceClause(IdentityFunction2 function)
        {
            KeywordSpace(StringResolver.GetString(-322443997));
            
            PrintOpenParen();
            
            PrintDataType(function.Operand);
            
            if (function.Second != null || function.First != null)
            {
                CommaSpace();
                
                PrintNode(function.First);
                
                CommaSpace();
                
                PrintNode(function.Second);
            }
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// The parentheses enclose the optional Inner8 and are left empty when it is null.
        /// </summary>
        private void WriteSetClause(ParenthesizedNode5 node)
        {
            Keyword(nameof(TokenId.Isjson));
            
            PrintOpenParen();
            
            if (node.Inner8 != null)
            {
                PrintNode(node.Inner8);
            }
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// FirstChild is always the first argument. FourthChild is considered only when ThirdChild
        /// is present, so a FourthChild without a ThirdChild is not written. SecondChild, when set,
        /// is written after the closing parenthesis through WriteFunctionOptions.
        /// </summary>
        private void WriteCreateTableClause(ChildQuadNode node)
        {
            Keyword(StringResolver.GetString(-322440633));
            
            PrintOpenParen();
            
            PrintNode(node.FirstChild);
            
            if (node.ThirdChild != null)
            {
                CommaSpace();
                
                PrintNode(node.ThirdChild);
                
                if (node.FourthChild != null)
                {
                    CommaSpace();
                    
                    PrintNode(node.FourthChild);
                }
            }
            
            PrintCloseParen();
            
            if (node.SecondChild != null)
            {
                WriteFunctionOptions(node.SecondChild);
            }
        }
        
        /// <summary>
        /// Writes an optional single argument from DataType, then an optional OVER specification
        /// from ColumnName after the parentheses.
        /// </summary>
        private void WriteCreateViewClause(ColumnDefinitionNode5 node)
        {
            Keyword(StringResolver.GetString(-322440669));
            
            PrintOpenParen();
            
            if (node.DataType != null)
            {
                PrintNode(node.DataType);
            }
            
            PrintCloseParen();
            
            if (node.ColumnName != null)
            {
                WriteFunctionOptions(node.ColumnName);
            }
        }
        
        /// <summary>
        /// Condition is always the first argument. With ElseBranch present, Finalizer may follow as
        /// a third argument. Without ElseBranch but with Finalizer, the text VALUES is written
        /// unquoted in the second position between two separators, so Finalizer still lands third.
        /// Body, when set, is written after the parentheses through WriteFunctionOptions.
        /// </summary>
        private void WriteCreateFunctionClause(ScopedBlock block)
        {
            Keyword(StringResolver.GetString(-322440624));
            
            PrintOpenParen();
            
            PrintNode(block.Condition);
            
            if (block.ElseBranch != null)
            {
                CommaSpace();
                
                PrintNode(block.ElseBranch);
                
                if (block.Finalizer != null)
                {
                    CommaSpace();
                    
                    PrintNode(block.Finalizer);
                }
            }
            else if (block.Finalizer != null)
            {
                CommaSpace();
                
                Out("VALUES");
                
                CommaSpace();
                
                PrintNode(block.Finalizer);
            }
            
            PrintCloseParen();
            
            if (block.Body != null)
            {
                WriteFunctionOptions(block.Body);
            }
        }
        
        /// <summary>
        /// Writes the keyword and the multi-part name from Inner7 inside parentheses; Inner7 has no
        /// null check.
        /// </summary>
        private void WriteCreateSchemaClause(WrappedNode5 node)
        {
            Keyword(StringResolver.GetString(-322447140));
            
            PrintOpenParen();
            
            WriteMultiPartName(node.Inner7);
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Writes exactly two arguments separated by CommaSpace, neither with a null check.
        /// </summary>
        private void WriteCreateRoleClause(BinaryOperatorNode node)
        {
            Keyword(StringResolver.GetString(-322439126));
            
            PrintOpenParen();
            
            PrintNode(node.LeftOperand);
            
            CommaSpace();
            
            PrintNode(node.RightOperand);
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Same two-argument shape as the previous writer, reading LeftTyped and RightTyped.
        /// </summary>
        private void WriteCreateUserClause(BinaryTypedNode node)
        {
            Keyword(StringResolver.GetString(-322439062));
            
            PrintOpenParen();
            
            PrintNode(node.LeftTyped);
            
            CommaSpace();
            
            PrintNode(node.RightTyped);
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Writes CASE, then ElseExpression directly after it, then one WHEN and THEN pair per
        /// line, and finally an optional ELSE taken from OperandExpression. WhenExpressions and
        /// ThenExpressions are parallel lists read by the same index, so ThenExpressions must hold
        /// at least as many items as WhenExpressions. With no WHEN items, the output is CASE, the
        /// leading expression, any ELSE part and END.
        /// </summary>
        private void WriteCaseExpression(CaseExpression2 expression)
        {
            KeywordSpace("CASE");
            
            PrintNode(expression.ElseExpression);
            
            // IncreaseLevel raises the indent for the WHEN and ELSE lines, and EndIndentedBlock
            // closes that level before END, so the two calls must stay paired.
            IncreaseLevel();
            
            for (var i = 0; i < expression.WhenExpressions.Count; i++)
            {
                NewLine();
                
                KeywordSpace("WHEN");
                
                PrintNode(expression.WhenExpressions[i]);
                
                Space();
                
                KeywordSpace("THEN");
                
                PrintNode(expression.ThenExpressions[i]);
            }
            
            if (expression.OperandExpression != null)
            {
                NewLine();
                
                KeywordSpace("ELSE");
                
                PrintNode(expression.OperandExpression);
            }
            
            EndIndentedBlock();
            
            Keyword("END");
        }
        
        /// <summary>
        /// Uses the same layout as WriteCaseExpression but writes no expression after CASE. Items
        /// and OtherItems are the parallel WHEN and THEN lists, and LeadItem is the optional ELSE.
        /// END is written here with KeywordSpace rather than Keyword.
        /// </summary>
        private void WriteSimpleCaseExpression(ClauseListNode4 expression)
        {
            KeywordSpace("CASE");
            
            IncreaseLevel();
            
            for (var i = 0; i < expression.Items.Count; i++)
            {
                NewLine();
                
                KeywordSpace("WHEN");
                
                PrintNode(expression.Items[i]);
                
                Space();
                
                KeywordSpace("THEN");
                
                PrintNode(expression.OtherItems[i]);
            }
            
            if (expression.LeadItem != null)
            {
                NewLine();
                
                KeywordSpace("ELSE");
                
                PrintNode(expression.LeadItem);
            }
            
            EndIndentedBlock();
            
            KeywordSpace("END");
        }
        
        /// <summary>
        /// Writes the sign or ~ directly against the operand, then the operand with minimum
        /// precedence 70, the unary level. Every binary operand, at 60 or lower, is therefore
        /// parenthesized: a product becomes -(a * b), while an atom such as x, at 200, is written
        /// as -x.
        /// </summary>
        private void WriteUnaryOperator(UnaryExpression3 expression)
        {
            switch (expression.GetOperatorType())
            {
                case UnaryOperatorType.Positive:
                    Out("+");
                    break;
                case UnaryOperatorType.Negative:
                    Out("-");
                    break;
                case UnaryOperatorType.BitwiseNot:
                    Out("~");
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            
            WriteOperand(expression.Operand, 70);
        }
        
        /// <summary>
        /// Writes the keyword and a full query expression, produced by WriteQuerySpecification,
        /// inside parentheses.
        /// </summary>
        private void WriteExistsClause(WrappedNode2 node)
        {
            KeywordSpace(StringResolver.GetString(-322481416));
            
            PrintOpenParen();
            
            WriteQuerySpecification(node.Inner2);
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Right is optional inside the parentheses and Left is optional as an OVER specification
        /// after them; either may be null independently of the other.
        /// </summary>
        private void WriteCreateProcedureClause(ComparisonNode2 node)
        {
            Keyword(StringResolver.GetString(-322440579));
            
            PrintOpenParen();
            
            if (node.Right != null)
            {
                PrintNode(node.Right);
            }
            
            PrintCloseParen();
            
            if (node.Left != null)
            {
                WriteFunctionOptions(node.Left);
            }
        }
        
        private void WriteRawValue(NamedLiteral literal)
        {
            Out(literal.GetName());
        }
        
        /// <summary>
        /// Writes NOT and then the operand at minimum precedence 30, the level
        /// GetExpressionPrecedence gives this node type. Operands joined by AND (20) or OR (10) are
        /// parenthesized, as in NOT (a = 1 OR b = 2), while a comparison (40) is written bare, as
        /// in NOT a = 1.
        /// </summary>
        private void WriteCollateClause(WrapperNode10 node)
        {
            KeywordSpace("NOT");
            
            WriteOperand(node.Inner5, 30);
        }
        
        /// <summary>
        /// Selector, written as a data type, and WhenValue are required arguments and ElseValue is
        /// an optional third. When Inner is set, it follows the closing parenthesis after AS.
        /// </summary>
        private void WriteCreateIndexClause(PredicateExpression node)
        {
            Keyword(StringResolver.GetString(-322561600));
            
            PrintOpenParen();
            
            PrintDataType(node.Selector);
            
            CommaSpace();
            
            PrintNode(node.WhenValue);
            
            if (node.ElseValue != null)
            {
                CommaSpace();
                
                PrintNode(node.ElseValue);
            }
            
            PrintCloseParen();
            
            if (node.Inner != null)
            {
                Space();
                
                KeywordSpace(StringResolver.GetString(-322479418));
                
                PrintIdentifier(node.Inner);
            }
        }
        
        /// <summary>
        /// Writes Key, AS and the Value data type inside one pair of parentheses, then an
        /// optional Inner alias after AS.
        /// </summary>
        private void WriteAlterTableClause(TypedPairNode node)
        {
            Keyword(StringResolver.GetString(-322561486));
            
            PrintOpenParen();
            
            PrintNode(node.Key);
            
            Space();
            
            KeywordSpace(StringResolver.GetString(-322467819));
            
            PrintDataType(node.Value);
            
            PrintCloseParen();
            
            if (node.Inner != null)
            {
                Space();
                
                KeywordSpace(StringResolver.GetString(-322479418));
                
                PrintIdentifier(node.Inner);
            }
        }
        
        /// <summary>
        /// The parentheses are always empty; only the optional Child adds an OVER specification
        /// after them.
        /// </summary>
        private void WriteCreateTriggerClause(SingleChildNode4 node)
        {
            Keyword(nameof(TokenId.Cume_Dist));
            
            PrintOpenParen();
            
            PrintCloseParen();
            
            if (node.Child != null)
            {
                WriteFunctionOptions(node.Child);
            }
        }
        
        /// <summary>
        /// Writes Head, AS and the Body data type inside the parentheses, then an optional Inner
        /// alias after AS.
        /// </summary>
        private void WriteCreateStatisticsClause(HeadBodyNode node)
        {
            Keyword(StringResolver.GetString(-322561569));
            
            PrintOpenParen();
            
            PrintNode(node.Head);
            
            Space();
            
            KeywordSpace(StringResolver.GetString(-322467819));
            
            PrintDataType(node.Body);
            
            PrintCloseParen();
            
            if (node.Inner != null)
            {
                Space();
                
                KeywordSpace(StringResolver.GetString(-322479418));
                
                PrintIdentifier(node.Inner);
            }
        }
        
        /// <summary>
        /// Writes Head, AS and the Middle data type inside the parentheses. When Tail is
        /// non-null, USING padded on both sides and the Tail string follow before the closing
        /// parenthesis.
        /// </summary>
        private void WriteCreateTypeClause(HeadMiddleTailNode node)
        {
            Keyword(StringResolver.GetString(-322443282));
            
            PrintOpenParen();
            
            PrintNode(node.Head);
            
            Space();
            
            KeywordSpace(StringResolver.GetString(-322467819));
            
            PrintDataType(node.Middle);
            
            if (node.Tail != null)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467830));
                
                WriteIdentifierValue(node.Tail);
            }
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Writes a keyword resolved through StringResolver, then Source as a data type and Left,
        /// with Right as an optional third argument.
        /// </summary>
        private void WriteCreateSequenceOptionClause(TryConvertFunction function)
        {
            Keyword(StringResolver.GetString(-322567173));
            
            PrintOpenParen();
            
            PrintDataType(function.Source);
            
            CommaSpace();
            
            PrintNode(function.Left);
            
            if (function.Right != null)
            {
                CommaSpace();
                
                PrintNode(function.Right);
            }
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Writes Left and Right as two arguments; a non-null Operator adds WITHIN GROUP and a
        /// parenthesized ordering list from PrintSetOfColumns.
        /// </summary>
        private void WriteCreateSynonymClause(BinaryConditionNode node)
        {
            Keyword(StringResolver.GetString(-322561672));
            
            PrintOpenParen();
            
            PrintNode(node.Left);
            
            CommaSpace();
            
            PrintNode(node.Right);
            
            PrintCloseParen();
            
            if (node.Operator != null)
            {
                Space();
                
                Keyword(StringResolver.GetString(-322481178));
                
                PrintOpenParen();
                
                PrintSetOfColumns(node.Operator);
                
                PrintCloseParen();
            }
        }
        
        /// <summary>
        /// When TrimCharacters is set, the characters come first, optionally preceded by LEADING or
        /// TRAILING, and are followed by FROM before TrimSource. Without TrimCharacters only
        /// TrimSource is written, and the trim type is not consulted at all.
        /// </summary>
        private void WriteTrimFunction(TrimExpressionNode node)
        {
            Keyword(StringResolver.GetString(-322560624));
            
            PrintOpenParen();
            
            if (node.TrimCharacters != null)
            {
                // The outer test limits the direction keyword to Leading and Trailing, and the
                // inner switch picks between them; any other trim type writes the characters with
                // no keyword and no extra space.
                if (node.GetTrimType() == TrimType.Leading || node.GetTrimType() == TrimType.Trailing)
                {
                    switch (node.GetTrimType())
                    {
                        case TrimType.Leading:
                            Keyword("LEADING");
                            break;
                        case TrimType.Trailing:
                            Keyword("TRAILING");
                            break;
                    }
                    
                    Space();
                }
                
                PrintNode(node.TrimCharacters);
                
                Space();
                
                Keyword("FROM");
                
                Space();
            }
            
            PrintNode(node.TrimSource);
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Writes Source, AS and the JoinedTable data type inside the parentheses. When
        /// JoinCondition is set, USING padded on both sides and that string follow before the
        /// closing parenthesis.
        /// </summary>
        private void WriteAlterSchemaClause(JoinClause node)
        {
            Keyword(StringResolver.GetString(-322446995));
            
            PrintOpenParen();
            
            PrintNode(node.Source);
            
            Space();
            
            KeywordSpace(StringResolver.GetString(-322467819));
            
            PrintDataType(node.JoinedTable);
            
            if (node.JoinCondition != null)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467830));
                
                WriteIdentifierValue(node.JoinCondition);
            }
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Takes up to three separated arguments: First, Second and an optional Fifth. Third and
        /// Fourth are optional AS aliases attached to First and Second respectively, so each
        /// one appears right after its argument and before the next separator.
        /// </summary>
        private void WriteConvertClause(ChildFiveNode node)
        {
            Keyword(StringResolver.GetString(-322439110));
            
            PrintOpenParen();
            
            PrintNode(node.First);
            
            if (node.Third != null)
            {
                Space();
                
                KeywordSpace(StringResolver.GetString(-322479418));
                
                PrintIdentifier(node.Third);
            }
            
            CommaSpace();
            
            PrintNode(node.Second);
            
            if (node.Fourth != null)
            {
                Space();
                
                KeywordSpace(StringResolver.GetString(-322479418));
                
                PrintIdentifier(node.Fourth);
            }
            
            if (node.Fifth != null)
            {
                CommaSpace();
                
                PrintNode(node.Fifth);
            }
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// Writes the operand at minimum precedence 41, so a comparison or predicate operand (40)
        /// is parenthesized while an arithmetic one is not. It then writes IS, NOT when IsNegated
        /// is true, and NULL.
        /// </summary>
        private void WriteSpecialCastClause(NotExpression2 expression)
        {
            WriteOperand(expression.Operand, 41);
            
            Space();
            
            KeywordSpace(StringResolver.GetString(-322481650));
            
            if (expression.IsNegated())
            {
                KeywordSpace("NOT");
            }
            
            Keyword(StringResolver.GetString(-322465068));
        }
        
        /// <summary>
        /// Writes Left, an optional NOT, a keyword resolved through StringResolver and a
        /// parenthesized body. The body can hold a query from Operator, a list from Operands, or
        /// both one after the other. The operand list writes a separator after every item, and
        /// TrimToPosition then runs once on the trailing one.
        /// </summary>
        private void WriteFullTextClause(NegatableConditionNode condition)
        {
            PrintNode(condition.Left);
            
            Space();
            
            if (condition.IsNegated())
            {
                KeywordSpace("NOT");
            }
            
            KeywordSpace(StringResolver.GetString(-322481657));
            
            PrintOpenParen();
            
            if (condition.Operator != null)
            {
                WriteQuerySpecification(condition.Operator);
            }
            
            if (condition.Operands.Any)
            {
                foreach (SqlExpression operand in condition.Operands)
                {
                    PrintNode(operand);
                    
                    ListCommaSpace();
                }
                
                TrimToPosition();
            }
            
            // TrimWhiteSpace runs unconditionally before the closing parenthesis, so it also
            // covers the query-only and empty-body cases.
            TrimWhiteSpace();
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// All three operands use minimum precedence 41, one above the comparison level. A
        /// comparison or predicate operand is therefore parenthesized while an arithmetic one is
        /// not, so a + 1 BETWEEN 0 AND b * 2 needs no parentheses. Because the bounds use the same
        /// minimum, an AND or OR bound (20 or 10) is also wrapped, which keeps the predicate's own
        /// AND from being confused with it.
        /// </summary>
        private void WriteBetweenPredicate(TernaryExpression expression)
        {
            WriteOperand(expression.Condition, 41);
            
            Space();
            
            if (expression.GetNegated())
            {
                KeywordSpace("NOT");
            }
            
            KeywordSpace("BETWEEN");
            
            WriteOperand(expression.ThenBranch, 41);
            
            Space();
            
            KeywordSpace("AND");
            
            WriteOperand(expression.ElseBranch, 41);
        }
        
        /// <summary>
        /// The left operand uses minimum 41, like the BETWEEN writer, while the right operand goes
        /// straight to PrintNode and is never parenthesized here. The keyword comes from
        /// StringResolver and is preceded by NOT when the predicate is negated.
        /// </summary>
        private void WriteLikePredicate(BinaryPredicateNode predicate)
        {
            WriteOperand(predicate.LeftOperand, 41);
            
            Space();
            
            if (predicate.GetIsNegated())
            {
                KeywordSpace("NOT");
            }
            
            KeywordSpace(StringResolver.GetString(-322481604));
            
            PrintNode(predicate.RightOperand);
        }
        
        /// <summary>
        /// Ignores the node and writes a fixed string from StringResolver.
        /// </summary>
        private void WriteNullValue(SimpleNode node)
        {
            Out(StringResolver.GetString(-322476199));
        }
        
        /// <summary>
        /// Ignores the node and writes fixed text.
        /// </summary>
        private void WriteDefaultValue(EmptyTypedNode node)
        {
            Out(StringResolver.GetString(-322465068));
        }
        
        /// <summary>
        /// Writes the Operand, a quantifier keyword resolved through StringResolver and padded on
        /// both sides, and the Subquery in parentheses. Only the All and Some types are handled;
        /// any other type throws after the Operand has already been written.
        /// </summary>
        private void WriteQuantifiedComparison(QuantifiedComparison comparison)
        {
            PrintNode(comparison.Operand);
            
            switch (comparison.GetComparisonType())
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
            
            PrintOpenParen();
            
            PrintNode(comparison.Subquery);
            
            PrintCloseParen();
        }
        
        /// <summary>
        /// When GetIsDeferred is true, an optional Value identifier and a fixed StringResolver
        /// string come first. The optional Name is then written through WriteSelectTop, followed by
        /// Options as a comma-separated list in which each item passes through WriteSelectItem.
        /// WriteFromClause calls this method after a nested, parenthesized query.
        /// </summary>
        private void WriteSelectCore(QueryOptionsNode node)
        {
            if (node.GetIsDeferred())
            {
                if (node.Value != null)
                {
                    PrintIdentifier(node.Value);
                }
                
                Out(StringResolver.GetString(-322508489));
            }
            
            WriteSelectTop(node);
            
            PrintCommaSeparatedList<WrappedNode6>(node.Options, WriteSelectItem, true);
        }
        
        /// <summary>
        /// A negated item gets a StringResolver keyword before its operand.
        /// </summary>
        private void WriteSelectItem(WrappedNode6 item)
        {
            if (item.IsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322481191));
            }
            
            PrintNode(item.Operand);
        }
        
        /// <summary>
        /// Writes a StringResolver keyword and the Operand in parentheses, then a space and an OVER
        /// specification when Body is set.
        /// </summary>
        private void WriteCreateCursorClause(WrappedOperandNode node)
        {
            Keyword(StringResolver.GetString(-322438034));
            
            PrintOpenParen();
            
            PrintNode(node.Operand);
            
            PrintCloseParen();
            
            if (node.Body != null)
            {
                Space();
                
                WriteFunctionOptions(node.Body);
            }
        }
        
        /// <summary>
        /// Writes Name as a multi-part name only when it is set; otherwise it writes nothing.
        /// </summary>
        private void WriteSelectTop(QueryOptionsNode node)
        {
            if (node.Name != null)
            {
                WriteMultiPartName(node.Name);
            }
        }
        
        /// <summary>
        /// Maps each binary operator to a binding strength where a larger number binds tighter: OR
        /// 10, AND 20, comparisons 40, bitwise 45, additive 50 and multiplicative 60. Operators not
        /// listed, such as the old-style join operators, fall back to the comparison level 40.
        /// WriteOperand compares these numbers with the minimums passed by every operator and
        /// predicate writer, so changing one value moves parentheses everywhere those writers are
        /// used.
        /// </summary>
        static int GetOperatorPrecedence(OperatorType operatorType)
        {
            switch (operatorType)
            {
                case OperatorType.Or:
                    return 10;
                
                case OperatorType.And:
                    return 20;
                
                case OperatorType.Equality:
                case OperatorType.GreaterThan:
                case OperatorType.GreaterThanOrEqual:
                case OperatorType.Inequality:
                case OperatorType.LessThan:
                case OperatorType.LessThanOrEqual:
                    return 40;
                
                case OperatorType.BitwiseAnd:
                case OperatorType.BitwiseOr:
                case OperatorType.BitwiseXor:
                    return 45;
                
                case OperatorType.Addition:
                case OperatorType.Subtraction:
                    return 50;
                
                case OperatorType.Division:
                case OperatorType.Modulo:
                case OperatorType.Multiplication:
                    return 60;
                
                default:
                    return 40;
            }
        }
        
        /// <summary>
        /// Gives every expression a precedence on the same scale. Binary expressions use their
        /// operator's value, WrapperNode10 (written with NOT by WriteCollateClause) gets 30, the
        /// BETWEEN, LIKE and other predicate node types get 40, unary operators 70, and everything
        /// else 200. The value 200 is above every minimum used in this file, so names, literals,
        /// calls and other atoms are never wrapped.
        /// </summary>
        static int GetExpressionPrecedence(SqlExpression expression)
        {
            if (expression is BinaryExpression2 binaryOperation)
            {
                return GetOperatorPrecedence(binaryOperation.GetOperatorType());
            }
            
            if (expression is WrapperNode10)
            {
                return 30;
            }
            
            if (expression is TernaryExpression || expression is NegatableConditionNode || expression is BinaryPredicateNode || expression is NotExpression2)
            {
                return 40;
            }
            
            if (expression is UnaryExpression3)
            {
                return 70;
            }
            
            return 200;
        }
        
        /// <summary>
        /// Adds parentheses only when the expression binds more loosely than the position requires,
        /// meaning its precedence is strictly below minimumPrecedence; an equal value is written
        /// bare. A null expression skips the comparison and goes straight to PrintNode. The
        /// parentheses are written with Out directly rather than through PrintOpenParen and
        /// PrintCloseParen.
        /// </summary>
        internal void WriteOperand(SqlExpression expression, int minimumPrecedence)
        {
            if (expression != null && GetExpressionPrecedence(expression) < minimumPrecedence)
            {
                Out("(");
                
                PrintNode(expression);
                
                Out(")");
            }
            else
            {
                PrintNode(expression);
            }
        }
        
        /// <summary>
        /// The left operand gets the operator's own precedence and the right operand one more,
        /// which makes chains at the same level left-associative. For subtraction (50), (a - b) - c
        /// has a left child at 50, not below 50, so it prints as a - b - c. By contrast, a - (b -
        /// c) has a right child at 50, below 51, and keeps its parentheses. Likewise (a + b) * c
        /// keeps them because 50 is below 60.
        /// </summary>
        private void WriteBinaryExpression(BinaryExpression2 expression)
        {
            var thisPoints = GetOperatorPrecedence(expression.GetOperatorType());
            
            WriteOperand(expression.Left, thisPoints);
            
            Space();
            
            WriteOperatorSymbol(expression.GetOperatorType());
            
            Space();
            
            WriteOperand(expression.Right, thisPoints + 1);
        }
        
        /// <summary>
        /// Maps each operator to its SQL symbol or keyword. AND and OR go through Out just like the
        /// symbols, so the spaces around them come from WriteBinaryExpression. Unknown operators
        /// throw.
        /// </summary>
        private void WriteOperatorSymbol(OperatorType operatorType)
        {
            switch (operatorType)
            {
                case OperatorType.Addition:
                    Out("+");
                    
                    break;
                case OperatorType.Subtraction:
                    Out("-");
                    
                    break;
                case OperatorType.Multiplication:
                    Out("*");
                    
                    break;
                case OperatorType.Division:
                    Out("/");
                    
                    break;
                case OperatorType.Equality:
                    Out("=");
                    
                    break;
                case OperatorType.Inequality:
                    Out("<>");
                    
                    break;
                case OperatorType.GreaterThan:
                    Out(">");
                    
                    break;
                case OperatorType.LessThan:
                    Out("<");
                    
                    break;
                case OperatorType.GreaterThanOrEqual:
                    Out(">=");
                    
                    break;
                case OperatorType.LessThanOrEqual:
                    Out("<=");
                    
                    break;
                case OperatorType.And:
                    Out("AND");
                    
                    break;
                case OperatorType.Or:
                    Out("OR");
                    
                    break;
                case OperatorType.Modulo:
                    Out("%");
                    
                    break;
                case OperatorType.BitwiseAnd:
                    Out("&");
                    
                    break;
                case OperatorType.BitwiseOr:
                    Out("|");
                    
                    break;
                case OperatorType.BitwiseXor:
                    Out("^");
                    
                    break;
                case OperatorType.OldStyleLeftJoin:
                    Out("*=");
                    
                    break;
                case OperatorType.OldStyleRightJoin:
                    Out("=*");
                    
                    break;
                default:
                    throw new ArgumentOutOfRangeException("a");
            }
        }
        
        /// <summary>
        /// Writes one side of a query expression and then any set operations chained to it. A
        /// nested Inner4 is written recursively in parentheses, optionally followed by
        /// PrintLiteralToken output and an OrderBy part through WriteSelectCore; OrderBy is
        /// consulted only in that nested branch. Without Inner4, Query is written as a query
        /// specification, and with neither only the VALUES keyword appears.
        /// </summary>
        private void WriteFromClause(QueryExpression2 query)
        {
            if (query.Inner4 != null)
            {
                PrintOpenParen();
                
                WriteFromClause(query.Inner4);
                
                PrintCloseParen();
                
                if (query.OrderBy != null)
                {
                    PrintLiteralToken();
                    
                    WriteSelectCore(query.OrderBy);
                }
            }
            else if (query.Query != null)
            {
                PrintQuerySpecification(query.Query);
            }
            else
            {
                KeywordSpace("VALUES");
            }
            
            if (!query.Clauses.Any)
            {
                return;
            }
            
            // Each clause adds a set operator between two line breaks, then its right side through
            // WriteQuerySpecification, which re-enters this method and so can carry its own
            // nesting and chains.
            foreach (JoinClause2 applyClause in query.Clauses)
            {
                NewLine();
                
                WriteQueryJoinOperator(applyClause.GetJoinType());
                
                NewLine();
                
                WriteQuerySpecification(applyClause.Source);
            }
        }
        
        /// <summary>
        /// Writes OPTION and the options as a comma-separated list. Each item is either a query
        /// hint delegated to WriteQueryHint, which reads SecondChild, or LABEL followed by the Eq
        /// call and the FirstChild value. Other option types throw partway through the list.
        /// </summary>
        private void WriteOptionClause(Parser.TSQL.Base.Ast.OptionClause clause)
        {
            KeywordSpace("OPTION");
            
            PrintCommaSeparatedList<QueryOptionNode>(clause.Options, option =>
            {
                var optionType = option.GetOptionType();
                
                switch (optionType)
                {
                    case QueryOptionType.Hint:
                        WriteQueryHint(option.SecondChild);
                        
                        break;
                    case QueryOptionType.Label:
                        Keyword("LABEL");
                        
                        Eq();
                        
                        WriteIdentifierValue(option.FirstChild);
                        
                        break;
                    default:
                        throw new ArgumentOutOfRangeException();
                }
            }, true);
        }
        
        /// <summary>
        /// Writes one hint. Hints with no argument use Keyword, while those followed by a value use
        /// KeywordSpace or the Eq call before it. The value comes from a different property
        /// depending on the hint: Top (set from Omni) or else the parsed Budget, Rows and Cost for
        /// MAXRECURSION, MAXDOP and FAST, Offset and Limit for the grant percentages, Fetch for QUERYTRACEON, Target for USE PLAN, SelectItems for USE HINT, and
        /// Qualifier with Arguments for TABLE HINT. Unknown hint types throw.
        /// </summary>
        private void WriteQueryHint(QueryOptionsNode2 hint)
        {
            var hintType = hint.GetHintType();
            
            switch (hintType)
            {
                case QueryHintType.MaxRecursion:
                    KeywordSpace("MAXRECURSION");
                    
                    PrintNode(hint.Top ?? hint.Budget);
                    
                    break;
                case QueryHintType.Recompile:
                    Keyword("RECOMPILE");
                    
                    break;
                case QueryHintType.MaxDop:
                    KeywordSpace("MAXDOP");
                    
                    PrintNode(hint.Top ?? hint.Rows);
                    
                    break;
                case QueryHintType.HashGroup:
                    Keyword("HASH GROUP");
                    
                    break;
                case QueryHintType.HashJoin:
                    Keyword("HASH JOIN");
                    
                    break;
                case QueryHintType.HashUnion:
                    Keyword("HASH UNION");
                    
                    break;
                case QueryHintType.Fast:
                    KeywordSpace("FAST");
                    
                    PrintNode(hint.Top ?? hint.Cost);
                    
                    break;
                case QueryHintType.MergeJoin:
                    Keyword("MERGE JOIN");
                    
                    break;
                case QueryHintType.MergeUnion:
                    Keyword("MERGE UNION");
                    
                    break;
                case QueryHintType.OrderGroup:
                    Keyword("ORDER GROUP");
                    
                    break;
                case QueryHintType.LoopJoin:
                    Keyword("LOOP JOIN");
                    
                    break;
                case QueryHintType.ForceOrder:
                    Keyword("FORCE ORDER");
                    
                    break;
                case QueryHintType.KeepPlan:
                    Keyword("KEEP PLAN");
                    
                    break;
                // Optimize writes its own sub-choice: either the UNKNOWN keyword, or the Hints list
                // of variable assignments formatted by WriteOptimizeForVariable. Any other
                // optimize type throws after OPTIMIZE FOR has already been written.
                case QueryHintType.Optimize:
                    KeywordSpace(StringResolver.GetString(-322480771));
                    
                    var optimizeType = hint.GetOptimizeType();
                    
                    switch (optimizeType)
                    {
                        case OptimizeForType.Unknown:
                            Keyword(StringResolver.GetString(-322480792));
                            
                            break;
                        case OptimizeForType.Variables:
                            PrintCommaSeparatedList<AssignmentNode6>(hint.Hints, WriteOptimizeForVariable, true);
                            
                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                    
                    break;
                case QueryHintType.ConcatUnion:
                    Keyword("CONCAT UNION");
                    
                    break;
                case QueryHintType.DisableExternalPushdown:
                    Keyword("DISABLE EXTERNALPUSHDOWN");
                    
                    break;
                case QueryHintType.DisableOptimizedPlanForcing:
                    Keyword(StringResolver.GetString(-322480984));
                    
                    break;
                case QueryHintType.DisableScaleoutExecution:
                    Keyword(StringResolver.GetString(-322480955));
                    
                    break;
                case QueryHintType.ExpandViews:
                    Keyword("EXPAND VIEWS");
                    
                    break;
                case QueryHintType.ForceExternalPushdown:
                    Keyword("FORCE EXTERNALPUSHDOWN");
                    
                    break;
                case QueryHintType.ForceScaleoutExecution:
                    Keyword(StringResolver.GetString(-322481099));
                    
                    break;
                case QueryHintType.IgnoreNonclusteredColumnStoreIndex:
                    Keyword(StringResolver.GetString(-322481065));
                    
                    break;
                case QueryHintType.KeepFixedPlan:
                    Keyword("KEEP FIXED PLAN");
                    
                    break;
                case QueryHintType.MaxGrantPercent:
                    Keyword("MAX_GRANT_PERCENT");
                    
                    Eq();
                    
                    PrintNode(hint.Offset);
                    
                    break;
                case QueryHintType.MinGrantPercent:
                    Keyword("MIN_GRANT_PERCENT");
                    
                    Eq();
                    
                    PrintNode(hint.Limit);
                    
                    break;
                case QueryHintType.NoPerformanceSpool:
                    Keyword("NO_PERFORMANCE_SPOOL");
                    
                    break;
                case QueryHintType.ParameterizationForced:
                    Keyword("PARAMETERIZATION FORCED");
                    
                    break;
                case QueryHintType.ParameterizationSimple:
                    Keyword("PARAMETERIZATION SIMPLE");
                    
                    break;
                case QueryHintType.QueryTraceOn:
                    KeywordSpace("QUERYTRACEON");
                    
                    PrintNode(hint.Fetch);
                    
                    break;
                case QueryHintType.RobustPlan:
                    Keyword("ROBUST PLAN");
                    
                    break;
                // The table name comes first inside the parentheses, then a separator, then the
                // hint list passed with the flag false.
                case QueryHintType.TableHint:
                    Keyword("TABLE HINT");
                    
                    PrintOpenParen();
                    
                    WriteMultiPartName(hint.Qualifier);
                    
                    CommaSpace();
                    
                    PrintCommaSeparatedList<TableHintClause>(hint.Arguments, PrintTableHint, false);
                    
                    PrintCloseParen();
                    
                    break;
                case QueryHintType.UseHint:
                    Keyword("USE HINT");
                    
                    PrintCommaSeparatedList<QuotedStringLiteral>(hint.SelectItems, WriteIdentifierValue, true);
                    
                    break;
                case QueryHintType.UsePlan:
                    KeywordSpace("USE PLAN");
                    
                    WriteIdentifierValue(hint.Target);
                    
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
        
        /// <summary>
        /// A variable with a Right value is written as its name, the Eq call and the value. Without
        /// a Right value, it is written as its name followed by UNKNOWN after a space.
        /// </summary>
        private void WriteOptimizeForVariable(AssignmentNode6 assignment)
        {
            PrintIdentifier(assignment.Left);
            
            if (assignment.Right != null)
            {
                Eq();
                
                PrintNode(assignment.Right);
            }
            else
            {
                KeywordSpaceBefore("UNKNOWN");
            }
        }
        
        /// <summary>
        /// Writes the set operator keyword; the caller in WriteFromClause starts a new line before
        /// and after it, so the operator sits on a line of its own. Unknown join types throw.
        /// </summary>
        private void WriteQueryJoinOperator(QueryJoinType joinType)
        {
            switch (joinType)
            {
                case QueryJoinType.Union:
                    KeywordSpace("UNION");
                    
                    return;
                case QueryJoinType.UnionAll:
                    KeywordSpace("UNION ALL");
                    
                    return;
                case QueryJoinType.Except:
                    KeywordSpace("EXCEPT");
                    
                    return;
                case QueryJoinType.Intersect:
                    KeywordSpace("INTERSECT");
                    
                    return;
                default:
                    throw new ArgumentOutOfRangeException("a");
            }
        }
    }
}
