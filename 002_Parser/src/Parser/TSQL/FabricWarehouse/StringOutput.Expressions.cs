/*
 * Writes SQL text for query tree nodes into the shared Builder through small output helpers, with
 * FormatExpression as the hub: it switches on the node's runtime type, calls the matching writer,
 * and then appends any alias the node carries. Writers for clauses, windows, CASE, derived tables
 * and names call back into FormatExpression for nested expressions, so the output is built in one
 * depth-first pass. Indentation is held in Level, which IndentIn and IndentOut must change in
 * pairs. Several helpers read the last character of Builder to choose spacing or to remove
 * trailing separators. Every switch over a node kind that has a default throws
 * ArgumentOutOfRangeException for an unhandled kind, so adding a kind needs a matching case.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using System;
using System.Linq;
using System.Text;
namespace Parser.TSQL.FabricWarehouse
{
    public partial class StringOutput : Parser.Base.BaseStringOutput
    {
        /// <summary>
        /// Writes the leading keyword and then the clause kind. Browse is a single keyword. The XML
        /// and JSON forms write a mode keyword, an optional parenthesized Source for Path and Raw
        /// (XML) or Path (JSON), and then their directives. The XML and JSON Auto cases reuse the
        /// same resolved string, and so do their Path cases.
        /// </summary>
        private void  FormatForClause(ForClauseNode a)
        {
KeywordSpace(StringResolver.GetString(-322467031));
switch(a.GetForClauseType()) {
case ForClauseType.Browse:
Keyword(StringResolver.GetString(-322481903));
break;
case ForClauseType.Xml:
KeywordSpace(StringResolver.GetString(-322534370));
switch(a.GetForClauseXml()) {
case ForClauseXmlType.Auto:
Keyword(StringResolver.GetString(-322481918));
break;
case ForClauseXmlType.Path:
Keyword(StringResolver.GetString(-322481863));
// Source is preceded by a space here, unlike the Root and XmlSchema arguments below, which follow
// their keyword directly.
if (a.Source != null){
Space();
OpenParenthesis();
FormatIdentifierLiteral(a.Source);
CloseParenthesis();
}break;
case ForClauseXmlType.Explicit:
Keyword(StringResolver.GetString(-322481876));
break;
case ForClauseXmlType.Raw:
Keyword(StringResolver.GetString(-322481825));
if (a.Source != null){
Space();
OpenParenthesis();
FormatIdentifierLiteral(a.Source);
CloseParenthesis();
}break;
default:
throw new System.ArgumentOutOfRangeException();
}foreach (ForXmlDirective d1 in a.XmlDirectives)
{
// Every XML directive, the first one included, is preceded by CommaSpace because the mode keyword
// always comes before it; when XmlDirectives is empty the mode stands alone.
CommaSpace();
switch(d1) {
case ForXmlDirective.Base64:
Keyword(StringResolver.GetString(-322481835));
break;
case ForXmlDirective.Type:
Keyword(StringResolver.GetString(-322481855));
break;
case ForXmlDirective.Root:
Keyword(StringResolver.GetString(-322481804));
// Root takes its argument from Filter and XmlSchema takes it from Condition; when that field is
// null only the keyword is written.
if (a.Filter != null){
OpenParenthesis();
FormatIdentifierLiteral(a.Filter);
CloseParenthesis();
}break;
case ForXmlDirective.XmlData:
Keyword(StringResolver.GetString(-322481813));
break;
case ForXmlDirective.XmlSchema:
Keyword(StringResolver.GetString(-322482019));
if (a.Condition != null){
OpenParenthesis();
FormatIdentifierLiteral(a.Condition);
CloseParenthesis();
}break;
case ForXmlDirective.Elements:
Keyword(StringResolver.GetString(-322482035));
// This switch has no default, so an Elements modifier other than Absent or XsInil writes the bare
// keyword and raises no error.
switch(a.GetForClauseElements()) {
case ForClauseElementsModifierType.Absent:
Space();
Keyword(StringResolver.GetString(-322481999));
break;
case ForClauseElementsModifierType.XsInil:
Space();
Keyword(StringResolver.GetString(-322481988));
break;
}break;
default:
throw new System.ArgumentOutOfRangeException();
}
}
// Leaves the outer switch once all XML directives have been written.
break;
case ForClauseType.Json:
KeywordSpace(StringResolver.GetString(-322482014));
switch(a.GetForClauseJson()) {
case ForClauseJsonType.Auto:
Keyword(StringResolver.GetString(-322481918));
break;
case ForClauseJsonType.Path:
Keyword(StringResolver.GetString(-322481863));
if (a.Source != null){
Space();
OpenParenthesis();
FormatIdentifierLiteral(a.Source);
CloseParenthesis();
}break;
default:
throw new System.ArgumentOutOfRangeException();
}if (a.Items.Count != 0){
// JSON directives are written only when Items is non-empty, so no separator follows the mode when
// there are none.
CommaSpace();
PrintCommaSeparatedList<JsonDirectiveNode>(a.Items, FormatJsonDirective, false);
}break;
default:
throw new System.ArgumentOutOfRangeException();
}
        }
        /// <summary>
        /// Writes one JSON directive. Root reuses the resolved string of the XML Root directive and
        /// takes an optional parenthesized DirectiveValue.
        /// </summary>
        private void  FormatJsonDirective(JsonDirectiveNode a)
        {
switch(a.GetDirectiveType()) {
case JsonDirectiveType.Root:
Keyword(StringResolver.GetString(-322481804));
if (a.DirectiveValue != null){
OpenParenthesis();
FormatIdentifierLiteral(a.DirectiveValue);
CloseParenthesis();
}break;
case JsonDirectiveType.IncludeNullValues:
Keyword(StringResolver.GetString(-322481959));
break;
case JsonDirectiveType.WithoutArrayWrapper:
Keyword(StringResolver.GetString(-322481921));
break;
default:
throw new System.ArgumentOutOfRangeException();
}
        }
        /// <summary>
        /// Writes a keyword, then on an indented new line an optional parenthesized list from Head,
        /// followed by the named query entries in Items. Each entry is its Key, an optional
        /// parenthesized Extras list, a keyword, and the parenthesized query specification from
        /// Value. Level is raised on entry and lowered before the final NewLine, so those two calls
        /// must stay paired.
        /// </summary>
        private void  FormatQueryClause(ListNode a)
        {
KeywordSpace(StringResolver.GetString(-322467341));
IndentIn();
NewLine();
if (a.Head != null){
KeywordSpace(StringResolver.GetString(-322481949));
OpenParenthesis();
OpenIndentedBlock();
// TrimToRememberedPosition runs once after the loop rather than once per item, the same pattern
// this class uses for its other separated lists.
if (a.Head.Columns.Any){
foreach (FlaggedPairNode3 d1 in a.Head.Columns)
{
FormatAliasedExpression(d1);
PrintLineBreakWithIndent();
}TrimToRememberedPosition();
}CloseIndentedBlock();
CloseParenthesis();
}if (a.Items.Any){
// A comma and a line break separate the Head list from the entries only when both are present.
if (a.Head != null){
Comma();
NewLine();
}foreach (KeyValueNode d2 in a.Items)
{
PrintIdentifier(d2.Key);
Parser.Base.OwnedList<SimpleName> e2 = d2.Extras;
// Extras may be null or empty, and in either case no parentheses are written for the entry.
if (e2 is not null && e2.Any){
Space();
OpenParenthesis();
foreach (SimpleName e3 in d2.Extras)
{
PrintIdentifier(e3);
ListCommaSpace();
}TrimToRememberedPosition();
CloseParenthesis();
}Space();
KeywordSpace(StringResolver.GetString(-322467819));
NewLine();
OpenParenthesis();
FormatQuerySpecification(d2.Value);
CloseParenthesis();
BeginMarkedSection();
NewLine();
}TrimToRememberedPosition();
}IndentOut();
NewLine();
        }
        /// <summary>
        /// When the pair is negated, only a keyword and Left are written and Right is ignored.
        /// Otherwise the output is Left, a keyword with spaces on both sides, and Right as an
        /// identifier.
        /// </summary>
        private void  FormatAliasedExpression(FlaggedPairNode3 a)
        {
if (a.IsNegated()){
KeywordSpace(StringResolver.GetString(-322476199));
FormatIdentifierLiteral(a.Left);
}else {
FormatIdentifierLiteral(a.Left);
KeywordSpaceBoth(StringResolver.GetString(-322467819));
PrintIdentifier(a.Right);
}
        }
        private void  CloseParenthesis()
        {
Out(StringResolver.GetString(-322502800));
        }
        private void  OpenParenthesis()
        {
Out(StringResolver.GetString(-322502792));
        }
        /// <summary>
        /// Removes every trailing comma, not just one, and stops at an empty Builder. For example,
        /// text that ends in two commas loses both of them.
        /// </summary>
        private void  TrimTrailingComma()
        {
while (Builder.Length > 0 && Builder[Builder.Length - 1] == ','){
Builder.Length--;
}
        }
        private void  TrimTrailingSemicolon()
        {
while (Builder.Length > 0 && Builder[Builder.Length - 1] == ';'){
Builder.Length--;
}
        }
        /// <summary>
        /// Chooses the separator after a list item from the last character. A trailing comma gets a
        /// line break, and anything else, including an empty Builder, gets a space.
        /// </summary>
        private void  SpaceOrNewLineAfterComma()
        {
if (Builder.Length > 0 && Builder[Builder.Length - 1] == ','){
NewLine();
return;
}Space();
        }
        /// <summary>
        /// b selects inline mode. When it is true, as inside a window specification, no line break
        /// or indentation is added; when it is false the clause starts on a new indented line and
        /// Level is restored at the end. An assignment is followed by a keyword when its enabled
        /// flag is set. If From is set, its Left and optional Right expressions are each wrapped in
        /// fixed strings.
        /// </summary>
        private void  FormatPartitionClause(SetClauseNode2 a, bool b)
        {
if (!b)NewLine();
KeywordSpace(StringResolver.GetString(-322482161));
if (!b){
IndentIn();
NewLine();
}foreach (OptionalClause2 e1 in a.Assignments)
{
FormatExpression(e1.Clause);
if (e1.GetEnabled()){
Space();
Keyword(StringResolver.GetString(-322466815));
}ListCommaSpace();
}TrimToRememberedPosition();if (IsNotNull(a.From)){
Out(StringResolver.GetString(-322568663));
FormatExpression(a.From.Left);
Out(StringResolver.GetString(-322482125));
// Left is always written once From is set, but Right and its wrapping strings only when Right is
// present.
if (IsNotNull(a.From.Right)){
Out(StringResolver.GetString(-322568616));
FormatExpression(a.From.Right);
Out(StringResolver.GetString(-322482092));
}}if (!b)IndentOut();
        }
        private void  IndentIn()
        {
Level++;
        }
        /// <summary>
        /// Throws when Level is already zero or below, so an IndentOut without an earlier IndentIn
        /// fails instead of producing a negative level.
        /// </summary>
        private void  IndentOut()
        {
if (Level <= 0){
throw new System.Exception(StringResolver.GetString(-322482107));
}Level--;
        }
        /// <summary>
        /// Sets Level directly and has no range check, unlike IndentOut.
        /// </summary>
        private void  SetIndentLevel(int a)
        {
Level = a;
        }
        /// <summary>
        /// Because of the cast, an IExpression that is not a SqlExpression throws
        /// InvalidCastException. A null reference passes the cast and reaches the null case of
        /// FormatExpression.
        /// </summary>
        public override void PrintExpression(IExpression expression)
        {
FormatExpression((SqlExpression)expression);
        }
        /// <summary>
        /// C# takes the first matching type pattern, so a more derived node type must be listed
        /// before any base type it would also match. After the writer returns,
        /// FormatExpressionAlias appends the node's alias if it has one.
        /// </summary>
        internal void  FormatExpression(SqlExpression a)
        {
switch(a)
{
case QueryExpression2 d1:{WriteQueryExpression(d1);break;}
case DelegatingExpression d2:{FormatTrimmedExpression(d2);break;}
case GenericNode d3:{FormatKeywordLiteral(d3);break;}
case EmptyTypedNode d4:{WriteStarLiteral(d4);break;}
case BinaryPredicateNode d5:{WriteLikePredicate(d5);break;}
case TernaryExpression d6:{WriteBetweenPredicate(d6);break;}
case NegatableConditionNode d7:{WriteInPredicate(d7);break;}
case NotExpression2 d8:{WriteNullPredicate(d8);break;}
case SimpleNode d9:{WriteDefaultLiteral(d9);break;}
case QueryOptionsNode dab:{WriteCaseExpression(dab);break;}
case QuantifiedComparison dac:{WriteQuantifiedComparison(dac);break;}
case BinaryExpression2 dad:{WriteBinaryExpression(dad);break;}
case WrapperNode10 dae:{FormatExistsExpression(dae);break;}
case UnaryExpression3 daf:{FormatUnaryExpression(daf);break;}
case NamedLiteral dag:{FormatKeywordPredicate(dag);break;}
case CaseExpression2 dah:{FormatCaseExpression(dah);break;}
case ClauseListNode4 dai:{FormatSearchedCaseExpression(dai);break;}
case QuotedStringLiteral daj:{FormatIdentifierLiteral(daj);break;}
case NumericLiteral dak:{FormatStringLiteral(dak);break;}
case NamedNode3 dal:{FormatConstantLiteral(dal);break;}
case FullyQualifiedNameNode dam:{FormatTableReference(dam);break;}
case RealLiteral2 dan:{FormatRawTextLiteral(dan);break;}
case SimpleName dao:{PrintIdentifier(dao);break;}
case OdbcExpressionNode dap:{FormatOdbcLiteral(dap);break;}
case ChildFiveNode daq:{WriteSubstringFunction(daq);break;}
case TypedPairNode dar:{WriteColumnDefinition(dar);break;}
case PredicateExpression das:{WriteTwoArgumentFunction(das);break;}
case IndexDefinition2 dat:{PrintBulkInsert(dat);break;}
case WrappedNode2 dau:{FormatNotExpression(dau);break;}
case TableOptionsNode3 dav:{PrintBulkInsertOptions(dav);break;}
case IdentityFunction2 daw:{FormatDateAddFunction(daw);break;}
case WrappedNode5 dax:{FormatOutputClause(dax);break;}
case BinaryOperatorNode day:{FormatSubstringFunction(day);break;}
case BinaryTypedNode daz:{FormatRoundFunction(daz);break;}
case PercentileFunction dba:{FormatPercentile(dba);break;}
case HeadBodyNode dbb:{WriteParameterDefinition(dbb);break;}
case TryConvertFunction dbc:{WriteCoalesceExpression(dbc);break;}
case HeadMiddleTailNode dbd:{WriteVariableDefinition(dbd);break;}
case JoinClause dbe:{WriteNamedTypeClause(dbe);break;}
case ClauseListNode dbf:{FormatExpressionSequence(dbf);break;}
// These three node types share FormatOptionalKeyword and differ only in the keyword string they
// pass.
case AliasedNode dbg:{FormatOptionalKeyword(StringResolver.GetString(-322566820), dbg);break;}
case AstLeafNode dbh:{FormatOptionalKeyword(StringResolver.GetString(-322440200), dbh);break;}
case PlaceholderNode7 dbi:{FormatOptionalKeyword(StringResolver.GetString(-322567306), dbi);break;}
case WrappedOperandNode dbj:{WriteParenthesizedExpression(dbj);break;}
case ExtendedStatement dbk:{FormatCastExpression(dbk);break;}
// The arguments are passed in the order FirstChild, ThirdChild, FourthChild, SecondChild. The
// ScopedBlock case below likewise passes Body last.
case ChildQuadNode dbl:{PrintKeywordWithTypedArguments(StringResolver.GetString(-322440633), dbl.FirstChild, dbl.ThirdChild, dbl.FourthChild, dbl.SecondChild);break;}
case ScopedBlock dbm:{PrintKeywordWithTypedArguments(StringResolver.GetString(-322440624), dbm.Condition, dbm.ElseBranch, dbm.Finalizer, dbm.Body);break;}
case ComparisonNode2 dbn:{PrintKeywordWithTypedArgument(StringResolver.GetString(-322440579), dbn.Right, dbn.Left);break;}
case ColumnDefinitionNode5 dbo:{PrintKeywordWithTypedArgument(StringResolver.GetString(-322440669), dbo.DataType, dbo.ColumnName);break;}
case WrappedExpressionNode dbp:{FormatValueExpression(dbp);break;}
case BinaryConditionNode dbq:{FormatPivotExpression(dbq);break;}
case QueryExpressionNode dbr:{FormatQuerySpecification(dbr);break;}
case TrimExpressionNode dbs:{WriteTrimExpression(dbs);break;}
// A null expression writes a single keyword and returns early, so it skips the alias step.
case null:
Keyword(StringResolver.GetString(-322482080));
return;
// Any node type not listed throws TranspilationNotImplementedException, with the type name placed
// between two fixed strings.
default:
throw new Parser.Base.TranspilationNotImplementedException(StringResolver.GetString(-322566863) + a.GetType().Name + StringResolver.GetString(-322568633), (string)null);
}
FormatExpressionAlias(a);
        }
        /// <summary>
        /// Writes a keyword with Left and Right as two parenthesized arguments, then optionally a
        /// second keyword with a parenthesized list.
        /// </summary>
        private void  FormatPivotExpression(BinaryConditionNode a)
        {
Keyword(StringResolver.GetString(-322561672));
OpenParenthesis();
FormatExpression(a.Left);
CommaSpace();
FormatExpression(a.Right);
CloseParenthesis();
// The trailing list is written only when Operator and its Items both exist and hold at least one
// item.
if (a.Operator is not null && a.Operator.Items is not null && a.Operator.Items.Count > 0){
Space();
Keyword(StringResolver.GetString(-322481178));
OpenParenthesis();
KeywordSpace(StringResolver.GetString(-322482161));
PrintCommaSeparatedList<SqlExpression>(a.Operator.Items, FormatExpression, false);
CloseParenthesis();
}
        }
        private void  FormatValueExpression(WrappedExpressionNode a)
        {
PrintIdentifier(a.Inner9);
        }
        /// <summary>
        /// Writes the name from Left, then parenthesized arguments: an optional keyword when
        /// GetIsAll is true and the optional Right expression. A window specification follows when
        /// Modifier is set.
        /// </summary>
        private void  FormatCastExpression(ExtendedStatement a)
        {
PrintIdentifier(a.Left);
OpenParenthesis();
if (a.GetIsAll()){
KeywordSpace(StringResolver.GetString(-322481191));
}if (a.Right != null){
FormatExpression(a.Right);
}CloseParenthesis();
if (a.Modifier != null){
Space();
FormatWindowSpecification(a.Modifier);
}
        }
        /// <summary>
        /// The parentheses after the keyword are always empty. The window specification from Body
        /// is added only when Body is present.
        /// </summary>
        private void  FormatOptionalKeyword(string a, SingleBodyStatement b)
        {
Keyword(a);
OpenParenthesis();
CloseParenthesis();
if (b.Body != null){
Space();
FormatWindowSpecification(b.Body);
}
        }
        /// <summary>
        /// Writes Header and then each entry preceded by a dot, giving a chain of the form
        /// header.entry.entry.
        /// </summary>
        private void  FormatExpressionSequence(ClauseListNode a)
        {
FormatExpression(a.Header);
foreach (QueryOptionsNode d1 in a.Entries)
{
PrintDot();
FormatExpression(d1);
}
        }
        /// <summary>
        /// Compares the node's name case-insensitively against two fixed strings and writes the
        /// mapped replacement on a match. Any other name is written unchanged.
        /// </summary>
        private void  FormatKeywordLiteral(GenericNode a)
        {
string c1 = a.GetName();
Out(string.Equals(c1, StringResolver.GetString(-322571880), StringComparison.OrdinalIgnoreCase) ? StringResolver.GetString(-322539946) : (string.Equals(c1, StringResolver.GetString(-322571889), StringComparison.OrdinalIgnoreCase) ? StringResolver.GetString(-322505773) : c1));
        }
        /// <summary>
        /// Wraps the body in fixed opening and closing strings. The Function kind writes
        /// LeftOperand through WriteCaseExpression, while Date, Time and TimeStamp write
        /// RightOperand as literal text.
        /// </summary>
        private void  FormatOdbcLiteral(OdbcExpressionNode a)
        {
Out(StringResolver.GetString(-322481208));
switch(a.GetExpressionType()) {
case OdbcExpressionType.Function:
KeywordSpace(StringResolver.GetString(-322481216));
WriteCaseExpression(a.LeftOperand);
break;
case OdbcExpressionType.Date:
KeywordSpace(StringResolver.GetString(-322481159));
FormatIdentifierLiteral(a.RightOperand);
break;
case OdbcExpressionType.Time:
KeywordSpace(StringResolver.GetString(-322438212));
FormatIdentifierLiteral(a.RightOperand);
break;
case OdbcExpressionType.TimeStamp:
KeywordSpace(StringResolver.GetString(-322481167));
FormatIdentifierLiteral(a.RightOperand);
break;
default:
throw new System.ArgumentOutOfRangeException();
}Out(StringResolver.GetString(-322508940));
        }
        /// <summary>
        /// TrimWhiteSpace runs between the inner expression and the closing parenthesis.
        /// </summary>
        private void  FormatTrimmedExpression(DelegatingExpression a)
        {
OpenParenthesis();
FormatExpression(a.Inner6);
TrimWhiteSpace();
CloseParenthesis();
        }
        /// <summary>
        /// A Standard column writes Value, an optional keyword with Prefix, and then an alias
        /// clause when Target or DataType is set; Target wins if both are set. A VarOperation
        /// writes Name, the assignment operator for its operator kind, and Value.
        /// </summary>
        private void  FormatColumnDefinition(AssignmentNode2 a)
        {
switch(a.GetColumnKind()) {
case ColumnExpressionType.Standard:
FormatExpression(a.Value);
if (a.Prefix != null){
KeywordSpace(StringResolver.GetString(-322479418));
PrintIdentifier(a.Prefix);
}if (a.Target != null || a.DataType != null){
Space();
KeywordSpace(StringResolver.GetString(-322467819));
if (a.Target != null){
PrintIdentifier(a.Target);
}else {
FormatIdentifierLiteral(a.DataType);
}
}break;
case ColumnExpressionType.VarOperation:
PrintIdentifier(a.Name);
PrintAssignmentOperator(a.GetOperatorKind());
FormatExpression(a.Value);
break;
default:
throw new System.ArgumentOutOfRangeException();
}
        }
        /// <summary>
        /// Writes the keyword with two required arguments and an optional third, then stops after
        /// the optional Options if the node has neither Clauses nor Tail. Otherwise a line break and a keyword follow. When
        /// Tail is set it is written as a table reference in place of the parenthesized Clauses
        /// list. Options, if present, is written as an identifier after a keyword.
        /// </summary>
        private void  FormatRankingFunction(MultiPartNode a)
        {
KeywordSpace(StringResolver.GetString(-322443307));
OpenParenthesis();
FormatExpression(a.FirstPart);
CommaSpace();
FormatExpression(a.SecondPart);
if (IsNotNull(a.ThirdPart)){
CommaSpace();
FormatExpression(a.ThirdPart);
}CloseParenthesis();if (a.Clauses.Count == 0 && a.Tail == null){
if (a.Options != null){
Space();
KeywordSpace(StringResolver.GetString(-322467819));
PrintIdentifier(a.Options);
}
return;
}NewLine();
KeywordSpace(StringResolver.GetString(-322467341));
if (a.Tail != null){
FormatTableReference(a.Tail);
}else {
OpenParenthesis();
OpenIndentedBlock();
foreach (ExpressionQuadNode d1 in a.Clauses)
{
FormatSortSpecification(d1);
PrintLineBreakWithIndent();
}TrimToRememberedPosition();
CloseIndentedBlock();
CloseParenthesis();
}if (a.Options != null){
Space();
KeywordSpace(StringResolver.GetString(-322467819));
PrintIdentifier(a.Options);
}
        }
        /// <summary>
        /// Writes FirstOperand and the type arguments from Separator, then the optional Trailer and
        /// an optional keyword with SecondOperand.
        /// </summary>
        private void  FormatSortSpecification(ExpressionQuadNode a)
        {
PrintIdentifier(a.FirstOperand);
Space();
PrintTypeArguments(a.Separator);if (a.Trailer != null){
Space();
FormatExpression(a.Trailer);
}if (a.SecondOperand != null){
Space();
KeywordSpace(StringResolver.GetString(-322479418));
PrintIdentifier(a.SecondOperand);
}
        }
        /// <summary>
        /// The type switch has no default, so a percentile kind other than the two listed writes no
        /// leading keyword. The parenthesized group after the second keyword is always written and
        /// is empty when Partition is null. TrimLastTab is the final step after the indented block.
        /// </summary>
        private void  FormatPercentile(PercentileFunction a)
        {
switch(a.GetPercentileType()) {
case PercentileFunctionType.PercentileCont:
KeywordSpace(StringResolver.GetString(-322437326));
break;
case PercentileFunctionType.PercentileDisc:
KeywordSpace(StringResolver.GetString(-322437284));
break;
}OpenParenthesis();
FormatExpression(a.Value);
CloseParenthesis();
OpenIndentedBlock();
KeywordSpace(StringResolver.GetString(-322481178));
OpenParenthesis();
PrintIndexColumn(a.Order);
CloseParenthesis();
NewLine();
KeywordSpace(StringResolver.GetString(-322481387));
OpenParenthesis();
if (a.Partition != null){
FormatFunctionArguments(a.Partition);
}CloseParenthesis();
TrimLastTab();
        }
        /// <summary>
        /// Writes a keyword and a parenthesized body built from optional Source arguments, an
        /// inline partition clause from Condition, and a frame from Alias.
        /// </summary>
        private void  FormatWindowSpecification(FourPartNode a)
        {
KeywordSpace(StringResolver.GetString(-322481387));
OpenParenthesis();
if (IsNotNull(a.Source)){
FormatFunctionArguments(a.Source);
}if (IsNotNull(a.Condition)){
// The space is skipped right after the opening parenthesis, so with no Source the clause follows
// the parenthesis with no gap.
if (!EndsWithChar('(')){
Space();
}FormatPartitionClause(a.Condition, true);
}if (IsNotNull(a.Alias)){
Space();
FormatWindowFrame(a.Alias);
}CloseParenthesis();
        }
        /// <summary>
        /// Writes the frame unit keyword for Range or Rows, followed by the extent.
        /// </summary>
        private void  FormatWindowFrame(RowRangeClause a)
        {
switch(a.GetRangeType()) {
case RowRangeClauseType.Range:
KeywordSpace(StringResolver.GetString(-322481347));
break;
case RowRangeClauseType.Rows:
KeywordSpace(StringResolver.GetString(-322467476));
break;
default:
throw new System.ArgumentOutOfRangeException();
}FormatWindowFrameExtent(a.BoundValue);
        }
        /// <summary>
        /// Between takes its bounds from End, and Preceding takes its single bound from Start.
        /// </summary>
        private void  FormatWindowFrameExtent(WindowFrameExtent a)
        {
switch(a.GetExtentType()) {
case WindowFrameExtentType.Between:
FormatWindowFrameBetween(a.End);
break;
case WindowFrameExtentType.Preceding:
FormatWindowFramePreceding(a.Start);
break;
default:
throw new System.ArgumentOutOfRangeException();
}
        }
        /// <summary>
        /// Writes a keyword, the first bound, a keyword spaced on both sides, and the second bound.
        /// </summary>
        private void  FormatWindowFrameBetween(TwoOperandNode a)
        {
KeywordSpace(StringResolver.GetString(-322481359));
FormatWindowFrameBound(a.First);
KeywordSpaceBoth(StringResolver.GetString(-322467795));
FormatWindowFrameBound(a.Second);
        }
        /// <summary>
        /// Unbounded and current-row bounds are single keywords. Value bounds write Offset first
        /// and then a keyword with a leading space, so the number comes before the direction.
        /// </summary>
        private void  FormatWindowFrameBound(WindowFrameBound a)
        {
switch(a.GetBoundType()) {
case WindowFrameBoundType.UnboundedPreceding:
Keyword(StringResolver.GetString(-322481373));
break;
case WindowFrameBoundType.UnboundedFollowing:
Keyword(StringResolver.GetString(-322481335));
break;
case WindowFrameBoundType.ValuePreceding:
FormatStringLiteral(a.Offset);
KeywordSpaceBefore(StringResolver.GetString(-322481297));
break;
case WindowFrameBoundType.ValueFollowing:
FormatStringLiteral(a.Offset);
KeywordSpaceBefore(StringResolver.GetString(-322481505));
break;
case WindowFrameBoundType.CurrentRow:
Keyword(StringResolver.GetString(-322481521));
break;
default:
throw new System.ArgumentOutOfRangeException();
}
        }
        /// <summary>
        /// Matches the preceding and current-row cases of FormatWindowFrameBound for a frame with a
        /// single bound, and reuses the same resolved strings.
        /// </summary>
        private void  FormatWindowFramePreceding(WindowFrameBoundNode a)
        {
switch(a.GetWindowFrameType()) {
case WindowFramePrecedingType.Unbounded:
Keyword(StringResolver.GetString(-322481373));
break;
case WindowFramePrecedingType.Value:
FormatStringLiteral(a.Bound);
KeywordSpaceBefore(StringResolver.GetString(-322481297));
break;
case WindowFramePrecedingType.CurrentRow:
Keyword(StringResolver.GetString(-322481521));
break;
default:
throw new System.ArgumentOutOfRangeException();
}
        }
        /// <summary>
        /// Writes two keywords and then every item. No parentheses are written here; the callers
        /// supply them.
        /// </summary>
        private void  FormatFunctionArguments(ExpressionList2 a)
        {
KeywordSpace(StringResolver.GetString(-322481475));
KeywordSpace(StringResolver.GetString(-322481896));
foreach (SqlExpression d1 in a.Items)
{
FormatExpression(d1);
ListCommaSpace();
}TrimToRememberedPosition();
        }
        /// <summary>
        /// Returns false on an empty Builder instead of reading index -1.
        /// </summary>
        private bool  EndsWithChar(char a)
        {
if (Builder.Length == 0){
return false;
}return Builder[Builder.Length - 1] == a;
        }
        /// <summary>
        /// Parenthesizes one of six statement kinds, chosen by the derived table type, each held in
        /// its own Part field. The alias keyword and name come only from Part7, and the column list
        /// in Items is written only after that name. When Part7 is null, Items is ignored even if
        /// it is non-empty.
        /// </summary>
        private void  FormatDerivedTable(DerivedTableNode a)
        {
OpenParenthesis();
switch(a.GetDerivedTableType()) {
case DerivedTableType.Subquery:
FormatQuerySpecification(a.Part1);
break;
case DerivedTableType.Values:
FormatValuesClause(a.Part2);
break;
case DerivedTableType.Merge:
PrintCreateFunction(a.Part3);
break;
case DerivedTableType.Update:
PrintUpdateStatement(a.Part4);
break;
case DerivedTableType.Insert:
PrintCreateIndex(a.Part5);
break;
case DerivedTableType.Delete:
PrintCreateStatistics(a.Part6);
break;
default:
throw new System.ArgumentOutOfRangeException();
}
CloseParenthesis();
if (a.Part7 is null){
return;
}Space();
KeywordSpace(StringResolver.GetString(-322467819));
PrintIdentifier(a.Part7);
if (a.Items.Any){
PrintCommaSeparatedList<SimpleName>(a.Items, PrintIdentifier, true);
}
        }
        /// <summary>
        /// Writes Body, then an optional clause through FormatPartitionClause in its non-inline
        /// mode, then an optional for clause on a new line. The clause must come before the for
        /// clause.
        /// </summary>
        private void  FormatQuerySpecification(QueryExpressionNode a)
        {
WriteQueryExpression(a.Body);
if (a.Clause != null){
FormatPartitionClause(a.Clause, false);
}if (a.Modifier != null){
NewLine();
FormatForClause(a.Modifier);
}
        }
        /// <summary>
        /// Rows are separated by PrintCommaSeparatedList with its flag set to false, while each
        /// row's values use the flag set to true.
        /// </summary>
        private void  FormatValuesClause(EntryListNode3 a)
        {
KeywordSpace(StringResolver.GetString(-322466935));
OpenIndentedBlock();
PrintCommaSeparatedList<OwnedEntriesNode>(a.Entries, FormatValuesRow, false);
CloseIndentedBlock();
        }
        private void  FormatValuesRow(OwnedEntriesNode a)
        {
PrintCommaSeparatedList<SqlExpression>(a.Entries, FormatExpression, true);
        }
        /// <summary>
        /// These literal writers emit the stored name text exactly as the node holds it, with no
        /// quoting or escaping added here.
        /// </summary>
        private void  FormatRawTextLiteral(RealLiteral2 a)
        {
Out(a.GetName());
        }
        private void  FormatConstantLiteral(NamedNode3 a)
        {
Out(a.GetName());
        }
        /// <summary>
        /// Writes the name from the outermost part to the innermost, each optional part followed by
        /// a dot. For example, with only SchemaIdentifier and ObjectIdentifier set, the result is
        /// the schema name, a dot, and the object name. Inner, when set, is added after a keyword.
        /// </summary>
        private void  FormatTableReference(FullyQualifiedNameNode a)
        {
if (a.ServerIdentifier != null){
PrintIdentifier(a.ServerIdentifier);
PrintDot();
}if (a.DatabaseIdentifier != null){
PrintIdentifier(a.DatabaseIdentifier);
PrintDot();
}if (a.SchemaIdentifier != null){
PrintIdentifier(a.SchemaIdentifier);
PrintDot();
}PrintIdentifier(a.ObjectIdentifier);if (a.Inner != null){
Space();
KeywordSpace(StringResolver.GetString(-322479418));
PrintIdentifier(a.Inner);
}
        }
        /// <summary>
        /// Adds one space after the reference so callers can write further text right after it.
        /// </summary>
        private void  FormatTableReferenceWithSpace(FullyQualifiedNameNode a)
        {
FormatTableReference(a);
Space();
        }
        private void  FormatStringLiteral(NumericLiteral a)
        {
Out(a.GetName());
        }
        private void  FormatIdentifierLiteral(QuotedStringLiteral a)
        {
Out(a.GetName());
        }
        /// <summary>
        /// FormatExpression calls this after every node writer except in the null case; a node with
        /// no Inner gets nothing.
        /// </summary>
        private void  FormatExpressionAlias(SqlExpression a)
        {
if (a.Inner == null){
return;
}Space();
KeywordSpace(StringResolver.GetString(-322479418));
PrintIdentifier(a.Inner);
        }
        /// <summary>
        /// Writes the keyword and the type arguments from Operand. When either First or Second is
        /// set, both are written, so a null one goes through the null case of FormatExpression and
        /// writes its keyword.
        /// </summary>
        private void  FormatDateAddFunction(IdentityFunction2 a)
        {
KeywordSpace(StringResolver.GetString(-322443997));
OpenParenthesis();
PrintTypeArguments(a.Operand);if (a.Second != null || a.First != null){
CommaSpace();
FormatExpression(a.First);
CommaSpace();
FormatExpression(a.Second);
}CloseParenthesis();
        }
        /// <summary>
        /// Writes a keyword and then the table reference from Inner7 inside parentheses.
        /// </summary>
        private void  FormatOutputClause(WrappedNode5 a)
        {
Keyword(StringResolver.GetString(-322447140));
OpenParenthesis();
FormatTableReference(a.Inner7);
CloseParenthesis();
        }
        private void  FormatSubstringFunction(BinaryOperatorNode a)
        {
Keyword(StringResolver.GetString(-322439126));
OpenParenthesis();
FormatExpression(a.LeftOperand);
CommaSpace();
FormatExpression(a.RightOperand);
CloseParenthesis();
        }
        private void  FormatRoundFunction(BinaryTypedNode a)
        {
Keyword(StringResolver.GetString(-322439062));
OpenParenthesis();
FormatExpression(a.LeftTyped);
CommaSpace();
FormatExpression(a.RightTyped);
CloseParenthesis();
        }
        /// <summary>
        /// Writes ElseExpression right after the opening keyword, then each WhenExpressions and
        /// ThenExpressions pair on its own indented line. Both lists are read by the same index, so
        /// ThenExpressions must have at least as many items as WhenExpressions or indexing throws.
        /// OperandExpression, if set, gets its own line and keyword before the closing keyword.
        /// </summary>
        private void  FormatCaseExpression(CaseExpression2 a)
        {
KeywordSpace(StringResolver.GetString(-322481442));
FormatExpression(a.ElseExpression);
IndentIn();
for (int i = 0; i < a.WhenExpressions.Count; i++) {
NewLine();
KeywordSpace(StringResolver.GetString(-322481451));
FormatExpression(a.WhenExpressions[i]);
Space();
KeywordSpace(StringResolver.GetString(-322467805));
FormatExpression(a.ThenExpressions[i]);
}if (a.OperandExpression != null){
NewLine();
KeywordSpace(StringResolver.GetString(-322476457));
FormatExpression(a.OperandExpression);
}CloseIndentedBlock();Keyword(StringResolver.GetString(-322466437));
        }
        /// <summary>
        /// Has the same shape as FormatCaseExpression but no leading operand. Items and OtherItems
        /// are paired by index, LeadItem is the optional last branch, and the closing keyword is
        /// followed by a space.
        /// </summary>
        private void  FormatSearchedCaseExpression(ClauseListNode4 a)
        {
KeywordSpace(StringResolver.GetString(-322481442));
IndentIn();
for (int i = 0; i < a.Items.Count; i++) {
NewLine();
KeywordSpace(StringResolver.GetString(-322481451));
FormatExpression(a.Items[i]);
Space();
KeywordSpace(StringResolver.GetString(-322467805));
FormatExpression(a.OtherItems[i]);
}if (a.LeadItem != null){
NewLine();
KeywordSpace(StringResolver.GetString(-322476457));
FormatExpression(a.LeadItem);
}CloseIndentedBlock();KeywordSpace(StringResolver.GetString(-322466437));
        }
        /// <summary>
        /// Writes the operator sign, then the operand through WriteOperandWithPrecedence with the
        /// value 70.
        /// </summary>
        private void  FormatUnaryExpression(UnaryExpression3 a)
        {
switch(a.GetOperatorType()) {
case UnaryOperatorType.Positive:
Out(StringResolver.GetString(-322481464));
break;
case UnaryOperatorType.Negative:
Out(StringResolver.GetString(-322512227));
break;
case UnaryOperatorType.BitwiseNot:
Out(StringResolver.GetString(-322481472));
break;
default:
throw new System.ArgumentOutOfRangeException();
}
WriteOperandWithPrecedence(a.Operand, 70);
        }
        /// <summary>
        /// Writes a keyword and then the query specification from Inner2 inside parentheses.
        /// </summary>
        private void  FormatNotExpression(WrappedNode2 a)
        {
KeywordSpace(StringResolver.GetString(-322481416));
OpenParenthesis();
FormatQuerySpecification(a.Inner2);
CloseParenthesis();
        }
        private void  FormatKeywordPredicate(NamedLiteral a)
        {
Out(a.GetName());
        }
        /// <summary>
        /// Writes a keyword, then Inner5 through WriteOperandWithPrecedence with the value 30,
        /// lower than the 70 used for unary operators.
        /// </summary>
        private void  FormatExistsExpression(WrapperNode10 a)
        {
KeywordSpace(StringResolver.GetString(-322471111));
WriteOperandWithPrecedence(a.Inner5, 30);
        }
    }
}
