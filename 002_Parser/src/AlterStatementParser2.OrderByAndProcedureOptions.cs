/*
 * Recursive-descent routines that each read one T-SQL construct from the token stream and fill one
 * syntax node. They share one contract. Each node is created from the lookahead token's text range
 * before anything is consumed, and a false return from any sub-parse is passed straight up,
 * leaving the partly filled node in the out parameter. On success EndOffset is set from the last
 * consumed token. Routines that call Advance first skip their leading token without checking it,
 * so callers must choose them only after seeing that token. Optional parts are chosen by peeking
 * at the lookahead kind or at the token tables indexed by token id, where a nonzero entry marks
 * membership.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;

using System.Collections.Generic;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead {
bool ParseOpenXmlSource(out MultiPartNode ret) {
  ret = new MultiPartNode(LookAheadToken.TextRange);
  Advance();
  if (!TryConsumeToken(TokenId.OpenParen)) return false;
  SqlExpression e1; if (!ParseOrExpression(out e1)) return false;
  ret.FirstPart = e1;
  if (!TryConsumeToken(TokenId.Comma)) return false;
  SqlExpression e2; if (!ParseOrExpression(out e2)) return false;
  ret.SecondPart = e2;
  if (GetLookAheadTokenKind()==TokenId.Comma) {
    Advance();
    SqlExpression e3; if (!ParseOrExpression(out e3)) return false;
    ret.ThirdPart = e3;
  }
  if (!TryConsumeToken(TokenId.CloseParen)) return false;
  if (GetLookAheadTokenKind()==TokenId.With) {
    Advance();
    // After WITH, a name-like token selects a table name stored in Tail and an opening parenthesis
    // selects an inline column list. Any other token fails, so WITH never stands alone.
    if (ObjectNameStartTokens[(int)LookAheadToken.Id]!=0||AheadIsIdentifier()) {
      FullyQualifiedNameNode dt; if (!ParseMultiPartIdentifier(out dt)) return false;
      ret.Tail = dt;
    } else if (GetLookAheadTokenKind()==TokenId.OpenParen) {
      Advance();
      ExpressionQuadNode s1; if (!ParseColumnDefinition(out s1)) return false;
      ret.Clauses.Add(s1);
      while (GetLookAheadTokenKind()==TokenId.Comma) {
        Advance();
        ExpressionQuadNode s2; if (!ParseColumnDefinition(out s2)) return false;
        ret.Clauses.Add(s2);
      }
      if (!TryConsumeToken(TokenId.CloseParen)) return false;
    } else return false;
  }
  // AS is optional, but once the alias position is entered, a plain identifier or a temp-variable
  // name must follow. A bare AS followed by anything else fails.
  if (AheadIsAliasName()) {
    if (GetLookAheadTokenKind()==TokenId.As) Advance();
    if (AheadIsIdentifier()) {
      SimpleName dv; if (!ParseIdentifier(out dv)) return false;
      ret.Options = dv;
    } else if (GetLookAheadTokenKind()==TokenId.TempVar) {
      SimpleName dv; if (!ParseTempVariableName(out dv)) return false;
      ret.Options = dv;
    } else return false;
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Reads a variable name, then either = and an expression stored in Right, or one token of kind
/// Unknown, which is consumed and leaves Right unset. Any other token fails.
/// </summary>
bool ParseVariableAssignment(out AssignmentNode6 ret) {
  SimpleName declVar;
  var cur = LookAheadToken;
  ret = new AssignmentNode6(cur.TextRange);
  if (!ParseStringIdentifier(out declVar)) return false;
  ret.Left = declVar;
  SqlExpression rvalue;
  switch(GetLookAheadTokenKind()) {
  case TokenId.Equality:
    Advance();
    if (!ParseOrExpression(out rvalue)) return false;
    ret.Right = rvalue;
    break;
  case TokenId.Unknown:
    Advance();
    break;
  default: return false;
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Skips the leading keyword unchecked, then requires a parenthesised, comma-separated list of at
/// least one query option.
/// </summary>
bool ParseOptionClause(out Parser.TSQL.Base.Ast.OptionClause ret) {
  ret = new Parser.TSQL.Base.Ast.OptionClause(LookAheadToken.TextRange);
  Advance();
  if (!TryConsumeToken(TokenId.OpenParen)) return false;
  QueryOptionNode s1; if (!ParseQueryOption(out s1)) return false;
  ret.Options.Add(s1);
  while (GetLookAheadTokenKind()==TokenId.Comma) {
    Advance();
    QueryOptionNode s2; if (!ParseQueryOption(out s2)) return false;
    ret.Options.Add(s2);
  }
  if (!TryConsumeToken(TokenId.CloseParen)) return false;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Reads BY and one or more sort items. An OFFSET right after the last item is handed to
/// ParseOffsetFetch and stored in From. The OVER clause below reuses this routine for its ordering
/// part.
/// </summary>
bool ParseOrderByClause(out SetClauseNode2 ret) {
  ret = new SetClauseNode2(LookAheadToken.TextRange);
  Advance();
  if (!TryConsumeToken(TokenId.By)) return false;
  OptionalClause2 s1; if (!ParseSortItem(out s1)) return false;
  ret.Assignments.Add(s1);
  while (GetLookAheadTokenKind()==TokenId.Comma) {
    Advance();
    OptionalClause2 s2; if (!ParseSortItem(out s2)) return false;
    ret.Assignments.Add(s2);
  }
  if (GetLookAheadTokenKind()==TokenId.Offset) {
    OperandPairNode22 dw; if (!ParseOffsetFetch(out dw)) return false;
    ret.From = dw;
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// The SortOptionTokens table gates the modifier. ASC is consumed and keeps the default, DESC sets
/// the enabled flag, and USING must be followed by an identifier stored in Name. A token flagged in
/// the table but not handled by the switch makes the whole item fail.
/// </summary>
bool ParseSortItem(out OptionalClause2 ret) {
  TokenId gid;
  var cur = LookAheadToken;
  ret = new OptionalClause2(cur.TextRange);
  SqlExpression e; if (!ParseOrExpression(out e)) return false;
  ret.Clause = e;
  if (SortOptionTokens[(int)LookAheadToken.Id]!=0) {
    gid = GetLookAheadTokenKind();
    switch(gid) {
    case TokenId.Asc:
      Advance();
      break;
    case TokenId.Desc:
      Advance();
      ret.SetEnabled(true);
      break;
    case TokenId.Using:
      Advance();
      SimpleName df; if (!ParseIdentifier(out df)) return false;
      ret.Name = df;
      break;
    default: return false;
    }
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Same pattern as a sort item, but on a multi-part column name with only ASC or DESC. The
/// pre-check makes both optional, and only DESC sets the flagged state, so ASC and no modifier give
/// the same node.
/// </summary>
bool ParseSortColumn(out ConstraintEntry ret) {
  FullyQualifiedNameNode dt;
  var cur = LookAheadToken;
  ret = new ConstraintEntry(cur.TextRange);
  if (!ParseMultiPartIdentifier(out dt)) return false;
  ret.Constraint = dt;
  bool b;
  switch(GetLookAheadTokenKind()) {
  case TokenId.Asc:
  case TokenId.Desc:
    b=true;
    break;
  default: b=false; break;
  }
  if (b) {
    switch(GetLookAheadTokenKind()) {
    case TokenId.Asc:
      Advance();
      break;
    case TokenId.Desc:
      Advance();
      ret.SetFlagged(true);
      break;
    default: return false;
    }
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Skips the leading keyword, then reads one or more select elements into FirstItems before an
/// optional INTO target.
/// </summary>
bool ParseIntoClause(out MultiListNode ret) {
  ret = new MultiListNode(LookAheadToken.TextRange);
  Advance();
  AssignmentNode2 s1; if (!ParseSelectElement(out s1)) return false;
  ret.FirstItems.Add(s1);
  while (GetLookAheadTokenKind()==TokenId.Comma) {
    Advance();
    AssignmentNode2 s2; if (!ParseSelectElement(out s2)) return false;
    ret.FirstItems.Add(s2);
  }
  if (GetLookAheadTokenKind()==TokenId.Into) {
    Advance();
    // A local-variable target goes to Lead and a multi-part name goes to Tail, so exactly one of
    // the two is set once INTO is seen. Any other token after INTO fails.
    if (GetLookAheadTokenKind()==TokenId.LocalVar) {
      SimpleName dr; if (!ParseStringIdentifier(out dr)) return false;
      ret.Lead = dr;
    } else if (ObjectNameStartTokens[(int)LookAheadToken.Id]!=0||AheadIsIdentifier()) {
      FullyQualifiedNameNode dt; if (!ParseMultiPartIdentifier(out dt)) return false;
      ret.Tail = dt;
    } else return false;
    // An optional parenthesised list may follow either kind of target and needs at least one
    // identifier or variable. For example, INTO t (a, @b) gives SecondItems two entries.
    if (GetLookAheadTokenKind()==TokenId.OpenParen) {
      Advance();
      SimpleName s2; if (!ParseIdentifierOrVariable(out s2)) return false;
      ret.SecondItems.Add(s2);
      while (GetLookAheadTokenKind()==TokenId.Comma) {
        Advance();
        SimpleName s3; if (!ParseIdentifierOrVariable(out s3)) return false;
        ret.SecondItems.Add(s3);
      }
      if (!TryConsumeToken(TokenId.CloseParen)) return false;
    }
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// A bare identifier after the keyword names a window and fills Target. Otherwise a parenthesised
/// specification is read, and any other token fails.
/// </summary>
bool ParseOverClause(out FourPartNode ret) {
  ret = new FourPartNode(LookAheadToken.TextRange);
  Advance();
  bool b;
  if (AheadIsIdentifier()) {
    SimpleName dv; if (!ParseIdentifier(out dv)) return false;
    ret.Target = dv;
  } else if (GetLookAheadTokenKind()==TokenId.OpenParen) {
    Advance();
    // The three optional parts are tested in fixed order: PARTITION BY into Source, ORDER BY into
    // Condition, then a ROWS or RANGE frame into Alias. For (ORDER BY x ROWS UNBOUNDED PRECEDING),
    // Source stays unset. A PARTITION written after the ordering is not matched, and the
    // closing-parenthesis check then fails.
    if (GetLookAheadTokenKind()==TokenId.Partition) {
      ExpressionList2 s2; if (!ParsePartitionByClause(out s2)) return false;
      ret.Source = s2;
    }
    if (GetLookAheadTokenKind()==TokenId.Order) {
      SetClauseNode2 s2; if (!ParseOrderByClause(out s2)) return false;
      ret.Condition = s2;
    }
    switch(GetLookAheadTokenKind()) {
    case TokenId.Range:
    case TokenId.Rows:
      b=true;
      break;
    default: b=false; break;
    }
    if (b) {
      RowRangeClause s2; if (!ParseWindowFrame(out s2)) return false;
      ret.Alias = s2;
    }
    if (!TryConsumeToken(TokenId.CloseParen)) return false;
  } else return false;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Skips the first token unchecked, reads one expression and requires a closing parenthesis. Only
/// after that parenthesis may COLLATE and an identifier follow, stored in Inner.
/// </summary>
bool ParseCollateClause(out DelegatingExpression ret) {
  ret = new DelegatingExpression(LookAheadToken.TextRange);
  Advance();
  SqlExpression e; if (!ParseOrExpression(out e)) return false;
  ret.Inner6 = e;
  if (!TryConsumeToken(TokenId.CloseParen)) return false;
  if (GetLookAheadTokenKind()==TokenId.Collate) {
    Advance();
    SimpleName df; if (!ParseIdentifier(out df)) return false;
    ret.Inner = df;
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Skips the leading token, parses one full statement into Body and requires a closing parenthesis.
/// </summary>
bool ParseStatementInParens(out WrapperStatement3 ret) {
  ret = new WrapperStatement3(LookAheadToken.TextRange);
  Advance();
  Statement s; if (!ParseStatement(out s)) return false;
  ret.Body = s;
  if (!TryConsumeToken(TokenId.CloseParen)) return false;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Reads a parenthesised expression AS data type, with an optional USING string literal before the
/// closing parenthesis. Head, Middle and Tail take the three parts in source order.
/// </summary>
bool ParseEncryptByClause(out HeadMiddleTailNode ret) {
  ret = new HeadMiddleTailNode(LookAheadToken.TextRange);
  Advance();
  if (!TryConsumeToken(TokenId.OpenParen)) return false;
  SqlExpression e1; if (!ParseOrExpression(out e1)) return false;
  ret.Head = e1;
  if (!TryConsumeToken(TokenId.As)) return false;
  DataTypeReference d; if (!ParseDataType(out d)) return false;
  ret.Middle = d;
  if (GetLookAheadTokenKind()==TokenId.Using) {
    Advance();
    QuotedStringLiteral dw; if (!ParseStringLiteralOperand(out dw)) return false;
    ret.Tail = dw;
  }
  if (!TryConsumeToken(TokenId.CloseParen)) return false;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Requires BY after the skipped keyword and appends every expression that is returned. The call
/// passes a List out argument, so it binds to a different ParseExpressionList overload than the
/// StatementList one further down.
/// </summary>
bool ParsePartitionByClause(out ExpressionList2 ret) {
  ret = new ExpressionList2(LookAheadToken.TextRange);
  Advance();
  if (!TryConsumeToken(TokenId.By)) return false;
  List<SqlExpression> s1; if (!ParseExpressionList(out s1)) return false;
  ret.Items.AddRange(s1);
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Requires a dot right after the skipped token and stores the query options that follow in
/// Subquery.
/// </summary>
bool ParseObjectNameClause(out SubqueryStatement ret) {
  ret = new SubqueryStatement(LookAheadToken.TextRange);
  Advance();
  if (!TryConsumeToken(TokenId.Dot)) return false;
  QueryOptionsNode t; if (!ParseQueryOptions(out t)) return false;
  ret.Subquery = t;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Creates no node of its own. ret stays null when the expression fails, and on success the parsed
/// expression's own EndOffset is overwritten with the last consumed token's end.
/// </summary>
bool ParseExpressionTerm(out SqlExpression ret) {
  ret = null;
  SqlExpression e1; if (!ParseOrExpression(out e1)) return false;
  ret = e1;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Skips no leading token. It reads expression TO expression, so the node's range starts at the
/// first operand.
/// </summary>
bool ParseBetweenExpression(out TwoOperandNode2 ret) {
  ret = new TwoOperandNode2(LookAheadToken.TextRange);
  SqlExpression e1; if (!ParseOrExpression(out e1)) return false;
  ret.First = e1;
  if (!TryConsumeToken(TokenId.To)) return false;
  SqlExpression e2; if (!ParseOrExpression(out e2)) return false;
  ret.Second = e2;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// An identifier is stored as InnerExpression, while PRIMARY is consumed with nothing stored. An
/// unset InnerExpression therefore marks the PRIMARY case.
/// </summary>
bool ParsePrimaryOrNameKey(out ExpressionWrapper2 ret) {
  ret = new ExpressionWrapper2(LookAheadToken.TextRange);
  if (AheadIsIdentifier()) {
    SimpleName dv; if (!ParseIdentifier(out dv)) return false;
    ret.InnerExpression = dv;
  } else if (GetLookAheadTokenKind()==TokenId.Primary) {
    if (!TryConsumeToken(TokenId.Primary)) return false;
  } else return false;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// The keyword is consumed only after it matches, so a failure reads no token. The matched keyword
/// selects the option type.
/// </summary>
bool ParsePasswordOption(out PasswordOptionNode ret) {
  ret = new PasswordOptionNode(LookAheadToken.TextRange);
  switch(GetLookAheadTokenKind()) {
  case TokenId.Must_Change:
    Advance();
    ret.SetOptionType(PasswordOptionType.MustChange);
    break;
  case TokenId.Unlock:
    Advance();
    ret.SetOptionType(PasswordOptionType.Unlock);
    break;
  default: return false;
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Skips the leading token, reads a WITH clause into Target, then a required alias identifier into
/// Condition, with AS optional between them.
/// </summary>
bool ParseAliasedSource(out ThreePartNode2 ret) {
  ret = new ThreePartNode2(LookAheadToken.TextRange);
  Advance();
  WithClauseNode t; if (!ParseWithClause(out t)) return false;
  ret.Target = t;
  if (GetLookAheadTokenKind()==TokenId.As) Advance();
  SimpleName dv; if (!ParseIdentifier(out dv)) return false;
  ret.Condition = dv;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Same single-keyword pattern as the password option. LINUX or WINDOWS sets the platform type, and
/// anything else fails without consuming a token.
/// </summary>
bool ParsePlatformOption(out PlatformTypeNode ret) {
  var cur = LookAheadToken;
  ret = new PlatformTypeNode(cur.TextRange);
  switch(GetLookAheadTokenKind()) {
  case TokenId.Linux:
    Advance();
    ret.SetPlatformType(PlatformType.Linux);
    break;
  case TokenId.Windows:
    Advance();
    ret.SetPlatformType(PlatformType.Windows);
    break;
  default: return false;
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Skips the leading token and collects one or more comma-separated expressions into Statements.
/// </summary>
bool ParseExpressionList(out StatementList ret) {
  ret = new StatementList(LookAheadToken.TextRange);
  Advance();
  SqlExpression s1; if (!ParseOrExpression(out s1)) return false;
  ret.Statements.Add(s1);
  while (GetLookAheadTokenKind()==TokenId.Comma) {
    Advance();
    SqlExpression s2; if (!ParseOrExpression(out s2)) return false;
    ret.Statements.Add(s2);
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// EXEC and EXECUTE are checked without being consumed, so ParseExecuteAsClause sees its own
/// leading keyword. Every other option is a single keyword that maps straight to an option type.
/// </summary>
bool ParseProcedureOption(out ProcedureOptionNode ret) {
  var cur = LookAheadToken;
  ret = new ProcedureOptionNode(cur.TextRange);
  bool b;
  switch(GetLookAheadTokenKind()) {
  case TokenId.Exec:
  case TokenId.Execute:
    b=true;
    break;
  default: b=false; break;
  }
  if (b) {
    ExecuteAsClause ac; if (!ParseExecuteAsClause(out ac)) return false;
    ret.Options = ac;
    ret.SetProcedureOption(ProcedureOptionType.ExecuteAs);
  } else {
  switch(GetLookAheadTokenKind()) {
  case TokenId.Encryption:
    Advance();
    ret.SetProcedureOption(ProcedureOptionType.Encryption);
    break;
  case TokenId.Recompile:
    Advance();
    ret.SetProcedureOption(ProcedureOptionType.Recompile);
    break;
  case TokenId.Schemabinding:
    Advance();
    ret.SetProcedureOption(ProcedureOptionType.SchemaBinding);
    break;
  case TokenId.Native_Compilation:
    Advance();
    ret.SetProcedureOption(ProcedureOptionType.NativeCompilation);
    break;
  default: return false;
  }
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Skips the leading keyword and reads at least one procedure option, continuing while commas
/// follow.
/// </summary>
bool ParseProcedureOptions(out OptionListNode2 ret) {
  ret = new OptionListNode2(LookAheadToken.TextRange);
  Advance();
  ProcedureOptionNode s1; if (!ParseProcedureOption(out s1)) return false;
  ret.Items.Add(s1);
  while (GetLookAheadTokenKind()==TokenId.Comma) {
    Advance();
    ProcedureOptionNode s2; if (!ParseProcedureOption(out s2)) return false;
    ret.Items.Add(s2);
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
bool ParseProcedureParameter(out OptionFlagsNode ret) {
  TokenId gid;
  bool b;
  var cur = LookAheadToken;
  ret = new OptionFlagsNode(cur.TextRange);
  SimpleName dv; if (!ParseStringIdentifier(out dv)) return false;
  ret.Target = dv;
  if (GetLookAheadTokenKind()==TokenId.As) Advance();
  DataTypeReference d; if (!ParseDataType(out d)) return false;
  ret.Source = d;
  // VARYING is recorded through the original flag.
  if (GetLookAheadTokenKind()==TokenId.Varying) {
    Advance();
    ret.SetIsOriginal(true);
  }
  gid = GetLookAheadTokenKind();
  switch(gid) {
  case TokenId.Not:
  case TokenId.Null:
    b=true;
    break;
  default: b=false; break;
  }
  // NOT must be followed by NULL. NOT NULL sets the nullable flag to true and a bare NULL sets it
  // to false, so the flag keeps its default when neither is written.
  if (b) {
    gid = GetLookAheadTokenKind();
    switch(gid) {
    case TokenId.Not:
      Advance();
      if (!TryConsumeToken(TokenId.Null)) return false;
      ret.SetIsNullable(true);
      break;
    case TokenId.Null:
      Advance();
      ret.SetIsNullable(false);
      break;
    default: return false;
    }
  }
  // The default value uses ParseExpression rather than the ParseOrExpression used elsewhere in
  // these routines.
  if (GetLookAheadTokenKind()==TokenId.Equality) {
    Advance();
    SqlExpression e; if (!ParseOrExpression(out e)) return false;
    ret.Value = e;
  }
  switch(GetLookAheadTokenKind()) {
  case TokenId.Out:
  case TokenId.Output:
    b=true;
    break;
  default: b=false; break;
  }
  // OUT and OUTPUT are both consumed and set the same ignored flag, so the node does not record
  // which spelling was written.
  if (b) {
    gid = GetLookAheadTokenKind();
    switch(gid) {
    case TokenId.Out:
      Advance();
      ret.SetIsIgnored(true);
      break;
    case TokenId.Output:
      Advance();
      ret.SetIsIgnored(true);
      break;
    default: return false;
    }
  }
  // READONLY is recorded through the clustered flag.
  if (GetLookAheadTokenKind()==TokenId.Readonly) {
    Advance();
    ret.SetIsClustered(true);
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Reads name AS, then either SQL alone or XQUERY followed by a string literal stored in Condition.
/// Both forms then require a data type, stored in Value.
/// </summary>
bool ParseSqlOrXqueryClause(out UpdateAssignment ret) {
  TokenId gid;
  var cur = LookAheadToken;
  ret = new UpdateAssignment(cur.TextRange);
  SimpleName dv; if (!ParseIdentifier(out dv)) return false;
  ret.Target = dv;
  if (!TryConsumeToken(TokenId.As)) return false;
  gid = GetLookAheadTokenKind();
  switch(gid) {
  case TokenId.Sql:
    Advance();
    break;
  case TokenId.Xquery:
    Advance();
    QuotedStringLiteral dw; if (!ParseStringLiteralOperand(out dw)) return false;
    ret.Condition = dw;
    break;
  default: return false;
  }
  DataTypeReference d; if (!ParseDataType(out d)) return false;
  ret.Value = d;
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Reads one name = number statistic per call and writes each kind to its own operand slot, so a
/// node from a single call has exactly one operand set.
/// </summary>
bool ParseQueryStoreStatistic(out FourChildNode ret) {
  ret = new FourChildNode(LookAheadToken.TextRange);
  switch(GetLookAheadTokenKind()) {
  case TokenId.Stale_Capture_Policy_Threshold:
    {
    Advance();
    if (!TryConsumeToken(TokenId.Equality)) return false;
    NumericLiteral s; if (!ParseNameLiteral(out s)) return false;
    ret.SecondOperand = s;
    // The stale-capture threshold also needs a time-unit token from TimeUnitTokens after the
    // number. The unit is consumed but not stored.
    if (TimeUnitTokens[(int)LookAheadToken.Id]!=0) {
      Advance();
    } else return false;
    break;
    }
  case TokenId.Execution_Count:
    {
    Advance();
    if (!TryConsumeToken(TokenId.Equality)) return false;
    NumericLiteral s; if (!ParseNameLiteral(out s)) return false;
    ret.FirstOperand = s;
    break;
    }
  case TokenId.Total_Compile_Cpu_Time_Ms:
    {
    Advance();
    if (!TryConsumeToken(TokenId.Equality)) return false;
    NumericLiteral s; if (!ParseNameLiteral(out s)) return false;
    ret.ThirdOperand = s;
    break;
    }
  case TokenId.Total_Execution_Cpu_Time_Ms:
    {
    Advance();
    if (!TryConsumeToken(TokenId.Equality)) return false;
    NumericLiteral s; if (!ParseNameLiteral(out s)) return false;
    ret.FourthOperand = s;
    break;
    }
  default: return false;
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// A query starts with either a parenthesised query, read recursively into Inner4, or SELECT, which
/// is handed to ParseQuerySpecification without being consumed. Any other start fails.
/// </summary>
bool ParseQueryExpression(out QueryExpression2 ret) {
  var cur = LookAheadToken;
  ret = new QueryExpression2(cur.TextRange);
  switch(GetLookAheadTokenKind()) {
  case TokenId.OpenParen:
    {
    Advance();
    QueryExpression2 e; if (!ParseQueryExpression(out e)) return false;
    ret.Inner4 = e;
    if (!TryConsumeToken(TokenId.CloseParen)) return false;
    // Only the parenthesised form may take a dot followed by query options, stored in OrderBy.
    if (GetLookAheadTokenKind()==TokenId.Dot) {
      Advance();
      QueryOptionsNode t; if (!ParseQueryOptions(out t)) return false;
      ret.OrderBy = t;
    }
    break;
    }
  case TokenId.Select:
    {
    QuerySpecification q; if (!ParseQuerySpecification(out q)) return false;
    ret.Query = q;
    break;
    }
  default: return false;
  }
  // While the lookahead is in SetOperatorTokens, ParseSetOperation is called and each result is
  // appended to Clauses in source order. The routine returns true once the lookahead is no longer
  // a set operator.
  while (SetOperatorTokens[(int)LookAheadToken.Id]!=0) {
    JoinClause2 t; if (!ParseSetOperation(out t)) return false;
    ret.Clauses.Add(t);
  }
  ret.EndOffset = Token.EndOffset;
  return true;
}
}
