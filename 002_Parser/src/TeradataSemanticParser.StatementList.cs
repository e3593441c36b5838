/*
 * Recursive-descent routines turn the token stream into syntax tree nodes: ParseStatementList
 * calls ParseStatement2 repeatedly, and ParseStatement2 looks at the next token to choose a
 * statement parser, such as ParseReplaceStatement or ParseExecuteStatement. Every routine returns
 * false on the first failure and passes it straight up, so a false return leaves its out node only
 * partly built. Most nodes take their start position from LookAheadToken before anything is
 * consumed, and get EndOffset from Token, the last consumed token, just before returning. Byte
 * tables indexed by token id test whether a token belongs to a set: a nonzero entry means it does.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
/// <summary>
/// Consumes the leading keyword, then chooses a sub-parser from the next token. The nodes from the
/// view, macro, function and other parsers replace the initial AlterObjectStatement. If the token
/// after the keyword has a zero entry in table 25, no dispatch happens and the bare
/// AlterObjectStatement is returned with success.
/// </summary>
private bool ParseReplaceStatement(out Statement result)  {
  result = null;
  TokenId kind;
  LimitClause2 loggingClause;
  bool isView;
  Token token;
  loggingClause = null;
  token = LookAheadToken;
  // The start offset is taken before Advance so that RangeFrom(start) covers the leading keyword.
  int start = token.StartOffset;
  Advance();
  result = new AlterObjectStatement(RangeFrom(start));
  // Set before any sub-parser runs, so the parsers called below can see it. It is not reset in
  // this method, even when a parse fails.
  IsReplacing = true;
  System.ReadOnlySpan<byte> replaceTable = GetParseTable25();
  token = LookAheadToken;
  // The table must have an entry for every token id, otherwise this index throws. The same holds
  // for every table lookup in this file.
  if (replaceTable[(int)token.Id] != 0)
  {
    kind = PeekTokenKind();
    // Recursive and View both lead to the view parser, because a recursive view starts with
    // Recursive instead of View.
    if (kind == TokenId.Recursive || kind == TokenId.View)
    {
      isView = true;
    }
    else
    {
      isView = false;
    }
    if (isView)
    {
      CreateViewStatement4 view;
      if (!ParseCreateViewStatement(out view))    {
        return false;
      }
      result = view;
    }
    else
    {
      kind = PeekTokenKind();
      switch (kind)
      {
      case TokenId.Macro:
        MacroStatement macro;
        if (!ParseMacro(out macro))      {
          return false;
        }
        result = macro;
        break;
      case TokenId.Function:
        FunctionOptions function;
        if (!ParseFunction(out function))      {
          return false;
        }
        result = function;
        break;
      case TokenId.Procedure:
        RoutineStatement procedure;
        if (!ParseProcedure(out procedure))      {
          return false;
        }
        result = procedure;
        break;
      case TokenId.Authorization:
        AuthorizationStatement authorization;
        if (!ParseAuthorizationStatement(out authorization))      {
          return false;
        }
        result = authorization;
        break;
      case TokenId.Cast:
        RoutineDefinition cast;
        if (!ParseCastDefinition(out cast))      {
          return false;
        }
        result = cast;
        break;
      case TokenId.Transform:
        OptionedStatement transform;
        if (!ParseCreateView(out transform))      {
          return false;
        }
        result = transform;
        break;
      case TokenId.Trigger:
        TriggerStatement3 trigger;
        if (!ParseCreateTrigger(out trigger))      {
          return false;
        }
        result = trigger;
        break;
      case TokenId.Query:
        Advance();
        // Advance has consumed the Query token, so token 150 must follow directly; otherwise the
        // whole statement fails.
        if (!ExpectToken((TokenId)150))      {
          return false;
        }
        if (!ParseLoggingClause(out loggingClause))      {
          return false;
        }
        // This cast holds only because this branch never reassigns result, so it is still the
        // AlterObjectStatement made at the start.
        AlterObjectStatement replaceStatement = (AlterObjectStatement)result;
        replaceStatement.SetOtherKind(OtherStatementKind.ReplaceQueryLogging);
        replaceStatement.Definition = loggingClause;
        break;
      default:
        System.ReadOnlySpan<byte> functionTable = GetFunctionKeywordTable();
        token = LookAheadToken;
        // Tokens in the function keyword table are checked before Ordering; any other token in
        // this default branch makes the statement fail.
        if (functionTable[(int)token.Id] != 0)
        {
          CreateFunctionStatement4 createFunction;
          if (!ParseCreateFunction(out createFunction))        {
            return false;
          }
          result = createFunction;
        }
        else if (PeekTokenKind() == TokenId.Ordering)
        {
          RoutineOrderingStatement ordering;
          if (!ParseOrderingDefinition(out ordering))        {
            return false;
          }
          result = ordering;
        }
        else
          return false;
        break;
      }
    }
  }
  Statement statement = result;
  // Token is now the last token consumed by whichever sub-parser ran, so the statement's end
  // covers all of its text.
  token = Token;
  statement.EndOffset = token.EndOffset;
  return true;
}
/// <summary>
/// Parses a name and then one of two shapes. The first is token 11 followed by a data type and
/// comma-separated column definitions, closed by token 1. The second is a bare data type followed
/// by any number of column definitions and an optional pair of numeric literals separated by token
/// 218. Fails if neither shape starts at the token after the name.
/// </summary>
private bool ParseViewDefinition(out ChildListNode4 result)  {
  result = new ChildListNode4(LookAheadToken.TextRange);
  NamedNodeBase lowerBound = null;
  NamedNodeBase upperBound = null;
  IdentifierNode name;
  if (!ParseObjectName(out name))  {
    return false;
  }
  result.First = name;
  if (IsCurrentToken((TokenId)11))  {
    Advance();
    DataTypeNode2 dataType;
    if (!ParseDataType(out dataType))    {
      return false;
    }
    // The first entry after token 11 is parsed as a data type and stored in Second. Only the
    // entries after a comma become column definitions in Items.
    result.Second = dataType;
    while (PeekTokenKind() == TokenId.Comma)    {
      Advance();
      ColumnDefinition3 column;
      if (!ParseColumnOption(out column))      {
        return false;
      }
      result.Items.Add(column);
    }
    if (!ExpectToken((TokenId)1))    {
      return false;
    }
  }
  else
  {
    System.ReadOnlySpan<byte> typeTable = GetParseTable28();
    // && binds tighter than ||, so a match in the type table is enough on its own. Tokens 7 and 12
    // and plain column names count only when the token is neither a column attribute nor token
    // 361.
    if (typeTable[(int)LookAheadToken.Id] != 0 || (IsCurrentToken((TokenId)7) || IsCurrentToken((TokenId)12) || IsPlainColumnName()) && (!IsColumnAttribute() && !IsCurrentToken((TokenId)361)))
    {
      DataTypeNode2 dataType;
      if (!ParseDataType(out dataType))      {
        return false;
      }
      result.Second = dataType;
      // Alternatives are joined by ||, so any one keeps the loop going. The group of five tokens
      // counts only when no constraint definition starts here, and token 51 counts only when
      // IsTemporalAsClause agrees. Each pass must consume at least one token through
      // ParseColumnDefinition, or the loop would not end.
      while (GetParseTable34()[(int)LookAheadToken.Id] != 0 || !IsConstraintDefinitionStart() && (IsCurrentToken((TokenId)79) || IsCurrentToken((TokenId)223) || IsCurrentToken((TokenId)184) || IsCurrentToken((TokenId)69) || IsCurrentToken((TokenId)194)) || IsCurrentToken((TokenId)51) && IsTemporalAsClause() || IsCurrentToken((TokenId)253) || IsCurrentTokenPair((TokenId)165, (TokenId)253) || IsCurrentTokenPair((TokenId)165, (TokenId)77) || IsCharacterLengthStart() || IsFormatClauseStart())
      {
        ColumnDefinition3 column;
        if (!ParseColumnOption(out column))      {
          return false;
        }
        result.Items.Add(column);
      }
      // The range is read only after all column definitions, and both bounds are required once the
      // first numeric literal is seen.
      if (IsNumericLiteralStart())
      {
        if (!ParseLiteral(out lowerBound))
        {
          return false;
        }
        if (!ExpectToken((TokenId)218))
        {
          return false;
        }
        if (!ParseLiteral(out upperBound))
        {
          return false;
        }
      }
    }
    else
      return false;
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Two leading prefixes are optional: With followed by token 392 sets the first option, and
/// Randomized followed by token 390 sets the second. After that, the clause is either a list of
/// conditional branches or a plain list of numeric sizes.
/// </summary>
private bool ParseSampleClause(out SelectQueryNode result)  {
  result = new SelectQueryNode(LookAheadToken.TextRange);
  if (PeekTokenKind() == TokenId.With)
  {
    Advance();
    if (!ExpectToken((TokenId)392))
    {
      return false;
    }
    result.SetFirstOption(true);
  }
  if (PeekTokenKind() == TokenId.Randomized)
  {
    Advance();
    if (!ExpectToken((TokenId)390))
    {
      return false;
    }
    result.SetSecondOption(true);
  }
  TokenId kind;
  bool isNumber;
  // Conditional form: one or more branches led by token 236 go into OrderItems, an optional Else
  // list goes into RightExpressions, and token 98 is required to close it.
  if (IsCurrentToken((TokenId)236))
  {
    ExpressionListNode3 condition;
    if (!ParseSampleCondition(out condition))    {
      return false;
    }
    result.OrderItems.Add(condition);
    while (IsCurrentToken((TokenId)236))    {
      ExpressionListNode3 nextCondition;
      if (!ParseSampleCondition(out nextCondition))      {
        return false;
      }
      result.OrderItems.Add(nextCondition);
    }
    if (PeekTokenKind() == TokenId.Else)    {
      Advance();
      result.SetFourthOption(true);
      NamedNodeBase elseValue;
      if (!ParseLiteral(out elseValue))      {
        return false;
      }
      result.RightExpressions.Add(elseValue);
      // The third option is a single flag shared by all values. A Percent after any one value sets
      // it, and a value without Percent does not clear it.
      if (PeekTokenKind() == TokenId.Percent)      {
        Advance();
        result.SetThirdOption(true);
      }
      while (PeekTokenKind() == TokenId.Comma)      {
        Advance();
        NamedNodeBase nextElseValue;
        if (!ParseLiteral(out nextElseValue))        {
          return false;
        }
        result.RightExpressions.Add(nextElseValue);
        if (PeekTokenKind() == TokenId.Percent)        {
          Advance();
          result.SetThirdOption(true);
        }
      }
    }
    if (!ExpectToken((TokenId)98))    {
      return false;
    }
  }
  else
  {
    kind = PeekTokenKind();
    // Plain form: only an integer or real literal can start it. For example, the tokens 10 , 20
    // Percent give two LeftExpressions and set the third option, because the flag is not kept per
    // value.
    if (kind == TokenId.IntegerLiteral || kind == TokenId.RealLiteral)
    {
      isNumber = true;
    }
    else
    {
      isNumber = false;
    }
    if (isNumber)
    {
      NamedNodeBase size;
      if (!ParseLiteral(out size))      {
        return false;
      }
      result.LeftExpressions.Add(size);
      if (PeekTokenKind() == TokenId.Percent)      {
        Advance();
        result.SetThirdOption(true);
      }
      while (PeekTokenKind() == TokenId.Comma)      {
        Advance();
        NamedNodeBase nextSize;
        if (!ParseLiteral(out nextSize))        {
          return false;
        }
        result.LeftExpressions.Add(nextSize);
        if (PeekTokenKind() == TokenId.Percent)        {
          Advance();
          result.SetThirdOption(true);
        }
      }
    }
    else
      return false;
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Parses one conditional branch. It skips the leading token that ParseSampleClause has already
/// matched as 236, reads the condition, expects token 214, and then reads one or more
/// comma-separated literals into Arguments. The branch's values are stored in Arguments, separate
/// from the clause-level lists.
/// </summary>
private bool ParseSampleCondition(out ExpressionListNode3 result)  {
  result = new ExpressionListNode3(LookAheadToken.TextRange);
  Advance();
  Expression condition;
  if (!ParseOrExpression(out condition))  {
    return false;
  }
  result.Operand = condition;
  if (!ExpectToken((TokenId)214))  {
    return false;
  }
  NamedNodeBase value;
  if (!ParseLiteral(out value))  {
    return false;
  }
  result.Arguments.Add(value);
  while (PeekTokenKind() == TokenId.Comma)  {
    Advance();
    NamedNodeBase nextValue;
    if (!ParseLiteral(out nextValue))    {
      return false;
    }
    result.Arguments.Add(nextValue);
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// The first Advance consumes the function keyword, and token 236 must follow. Each condition goes
/// into LeftArguments and its value into RightArguments, so index i in both lists forms one pair.
/// With two branches, each list holds two items. The optional Else value goes into Head, and token
/// 98 is required to close the expression.
/// </summary>
private bool ParseDecodeExpression(out ArgumentsNode result)  {
  result = new ArgumentsNode(LookAheadToken.TextRange);
  Advance();
  if (!ExpectToken((TokenId)236))  {
    return false;
  }
  Expression condition;
  if (!ParseOrExpression(out condition))  {
    return false;
  }
  result.LeftArguments.Add(condition);
  if (!ExpectToken((TokenId)214))  {
    return false;
  }
  Expression value;
  if (!ParseOrExpression(out value))  {
    return false;
  }
  result.RightArguments.Add(value);
  // Later branches are led by the When kind, not by token 236, and the loop stops at the first
  // token that is not When.
  while (PeekTokenKind() == TokenId.When)  {
    Advance();
    Expression nextCondition;
    if (!ParseOrExpression(out nextCondition))    {
      return false;
    }
    result.LeftArguments.Add(nextCondition);
    if (!ExpectToken((TokenId)214))    {
      return false;
    }
    Expression nextValue;
    if (!ParseOrExpression(out nextValue))    {
      return false;
    }
    result.RightArguments.Add(nextValue);
  }
  if (PeekTokenKind() == TokenId.Else)  {
    Advance();
    Expression elseValue;
    if (!ParseOrExpression(out elseValue))    {
      return false;
    }
    result.Head = elseValue;
  }
  if (!ExpectToken((TokenId)98))  {
    return false;
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Wraps a single select statement. ParseStatement2 calls it whenever the next token is in the
/// select-start table.
/// </summary>
private bool ParseExecuteStatement(out SubquerySelectStatement result)  {
  result = new SubquerySelectStatement(LookAheadToken.TextRange);
  SubqueryExpression query;
  if (!ParseSelectStatement(out query))  {
    return false;
  }
  result.Query = query;
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Parses exactly one option per call, so a caller must loop to read several. With after Start and
/// By after Increment are optional. Start, Increment, Maxvalue and Minvalue each need a following
/// expression. No must be followed by token 270 to give NoCycle. Any other token fails without
/// consuming anything.
/// </summary>
private bool ParseSequenceOption(out SequenceOptions2 result)  {
  result = new SequenceOptions2(LookAheadToken.TextRange);
  TokenId kind = PeekTokenKind();
  switch (kind)
  {
  case TokenId.Start:
    Advance();
    if (PeekTokenKind() == TokenId.With)    {
      Advance();
    }
    Expression startValue;
    if (!ParseOrExpression(out startValue))    {
      return false;
    }
    result.StartValue = startValue;
    result.SetOptionType(SequenceOptionType.StartWith);
    break;
  case TokenId.Increment:
    Advance();
    if (PeekTokenKind() == TokenId.By)    {
      Advance();
    }
    Expression incrementValue;
    if (!ParseOrExpression(out incrementValue))    {
      return false;
    }
    result.IncrementValue = incrementValue;
    result.SetOptionType(SequenceOptionType.IncrementBy);
    break;
  case TokenId.Maxvalue:
    Advance();
    Expression maxValue;
    if (!ParseOrExpression(out maxValue))    {
      return false;
    }
    result.MaxValue = maxValue;
    result.SetOptionType(SequenceOptionType.MaxValue);
    break;
  case TokenId.Nomaxvalue:
    Advance();
    result.SetOptionType(SequenceOptionType.NoMaxValue);
    break;
  case TokenId.Minvalue:
    Advance();
    Expression minValue;
    if (!ParseOrExpression(out minValue))    {
      return false;
    }
    result.MinValue = minValue;
    result.SetOptionType(SequenceOptionType.MinValue);
    break;
  case TokenId.Nominvalue:
    Advance();
    result.SetOptionType(SequenceOptionType.NoMinValue);
    break;
  case TokenId.Cycle:
    Advance();
    result.SetOptionType(SequenceOptionType.Cycle);
    break;
  case TokenId.No:
    Advance();
    if (!ExpectToken((TokenId)270))
    {
      return false;
    }
    result.SetOptionType(SequenceOptionType.NoCycle);
    break;
  default:
    return false;
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// An optional Equality token before the name is skipped. Arguments are read only when the next
/// token is OpenParen. They are separated by token 5 and closed by token 1, and at least one
/// argument is required once the parenthesis is open.
/// </summary>
private bool ParseAssignedItem(out ExpressionListNode5 result)  {
  result = new ExpressionListNode5(LookAheadToken.TextRange);
  if (PeekTokenKind() == TokenId.Equality)  {
    Advance();
  }
  QualifiedNameExpression name;
  if (!ParseObjectName(out name))  {
    return false;
  }
  result.Primary = name;
  if (PeekTokenKind() == TokenId.OpenParen)  {
    Advance();
    Expression argument;
    if (!ParseOrExpression(out argument))    {
      return false;
    }
    result.Expressions.Add(argument);
    while (IsCurrentToken((TokenId)5))    {
      Advance();
      Expression nextArgument;
      if (!ParseOrExpression(out nextArgument))      {
        return false;
      }
      result.Expressions.Add(nextArgument);
    }
    if (!ExpectToken((TokenId)1))    {
      return false;
    }
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Reads the set operator and then the query on its right. Union is first recorded as Union and
/// upgraded to UnionAll only when All follows. An All after Intersect or Minus is consumed without
/// changing the recorded type. Except is never followed by an All check.
/// </summary>
private bool ParseSetOperation(out SetOperationNode result)  {
  result = new SetOperationNode(LookAheadToken.TextRange);
  TokenId kind = PeekTokenKind();
  switch (kind)
  {
  case TokenId.Union:
    Advance();
    result.SetJoinType(QueryJoinType.Union);
    if (PeekTokenKind() == TokenId.All)    {
      Advance();
      result.SetJoinType(QueryJoinType.UnionAll);
    }
    break;
  case TokenId.Intersect:
    Advance();
    result.SetJoinType(QueryJoinType.Intersect);
    if (PeekTokenKind() == TokenId.All)
    {
      Advance();
    }
    break;
  case TokenId.Except:
    Advance();
    result.SetJoinType(QueryJoinType.Except);
    break;
  case TokenId.Minus:
    Advance();
    result.SetJoinType(QueryJoinType.Minus);
    if (PeekTokenKind() == TokenId.All)
    {
      Advance();
    }
    break;
  default:
    return false;
  }
  QuerySpecification2 query;
  if (!ParseQuerySpecification(out query))  {
    return false;
  }
  result.Query = query;
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Token 508 or 505 must come first, and only 505 sets the enabled flag. An optional target
/// follows: either token 510, an optional 514 and a name token stored as ForClause, or an object
/// name starting with token 7 or 12. Last comes an optional assignment: token 206, a name, token 28
/// and an expression.
/// </summary>
private bool ParseLockingOption(out ConditionalStatement3 result)  {
  result = new ConditionalStatement3(LookAheadToken.TextRange);
  IdentifierNode optionName = null;
  if (IsCurrentToken((TokenId)508))  {
    Advance();
  }
  else if (IsCurrentToken((TokenId)505))  {
    Advance();
    result.SetIsEnabled(true);
  }
  else
    return false;
  if (IsCurrentToken((TokenId)510) || IsCurrentToken((TokenId)7) || IsCurrentToken((TokenId)12))  {
    if (IsCurrentToken((TokenId)510))    {
      Advance();
      if (IsCurrentToken((TokenId)514))
      {
        Advance();
      }
      StringLiteral2 forClause;
      // ParseNameToken accepts whatever token comes next, so any token after 510 or 514 is taken
      // as the name.
      if (!ParseNameToken(out forClause))
      {
        return false;
      }
      result.ForClause = forClause;
    }
    else if (IsCurrentToken((TokenId)7) || IsCurrentToken((TokenId)12))
    {
      IdentifierNode objectName;
      if (!ParseObjectName(out objectName))
      {
        return false;
      }
      result.ObjectName = objectName;
    }
    else
      return false;
  }
  if (IsCurrentToken((TokenId)206))  {
    Advance();
    if (!ParseObjectName(out optionName))    {
      return false;
    }
    if (!ExpectToken((TokenId)28))    {
      return false;
    }
    Expression value;
    if (!ParseOrExpression(out value))    {
      return false;
    }
    result.Expression = value;
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Unlike ParseDecodeExpression, this form reads an operand into Left right after the keyword and
/// before token 236. The conditions go into FirstList and the results into SecondList, matched by
/// index. An optional Else result is stored in Right, and token 98 closes the expression.
/// </summary>
private bool ParseCaseExpression(out ExpressionListPairNode2 result)  {
  result = new ExpressionListPairNode2(LookAheadToken.TextRange);
  Advance();
  Expression operand;
  if (!ParseOrExpression(out operand))  {
    return false;
  }
  result.Left = operand;
  if (!ExpectToken((TokenId)236))  {
    return false;
  }
  Expression condition;
  if (!ParseOrExpression(out condition))  {
    return false;
  }
  result.FirstList.Add(condition);
  if (!ExpectToken((TokenId)214))  {
    return false;
  }
  Expression value;
  if (!ParseOrExpression(out value))  {
    return false;
  }
  result.SecondList.Add(value);
  while (PeekTokenKind() == TokenId.When)  {
    Advance();
    Expression nextCondition;
    if (!ParseOrExpression(out nextCondition))    {
      return false;
    }
    result.FirstList.Add(nextCondition);
    if (!ExpectToken((TokenId)214))    {
      return false;
    }
    Expression nextValue;
    if (!ParseOrExpression(out nextValue))    {
      return false;
    }
    result.SecondList.Add(nextValue);
  }
  if (PeekTokenKind() == TokenId.Else)  {
    Advance();
    Expression elseValue;
    if (!ParseOrExpression(out elseValue))    {
      return false;
    }
    result.Right = elseValue;
  }
  if (!ExpectToken((TokenId)98))  {
    return false;
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// Handles three forms: a Case_N list, a Range_N clause, or a function call. A function call is a
/// name followed by token 11, arguments and token 1. It may then be followed by a window spec led
/// by token 355, chained method calls led by token 6, and a return clause led by token 397. The
/// function node's range runs from the first token, recorded before any parsing.
/// </summary>
private bool ParseFromItem(out TeradataExpressionBase result)   {
  result = null;
  Token token;
  int start;
  QualifiedNameExpression functionName = null;
  QualifiedNameExpression styleName = null;
  IdentifierNode methodName = null;
  IdentifierNode characterSetName = null;
  Expression methodArgument = null;
  ColumnDefinitionNode3 returnColumn = null;
  DataTypeNode2 returnType = null;
  token = LookAheadToken;
  start = token.StartOffset;
  TokenId kind = PeekTokenKind();
  // Case_N and Range_N are tested before the function-name table, so these two kinds always take
  // their dedicated parsers.
  if (kind == TokenId.Case_N)
  {
    ListExpressionNode caseList;
    if (!TryParseCaseNList(out caseList))    {
      return false;
    }
    result = caseList;
  }
  else if (kind == TokenId.Range_N)
  {
    ExpressionGroup rangeList;
    if (!ParseDistributionClause(out rangeList))    {
      return false;
    }
    result = rangeList;
  }
  else
  {
    System.ReadOnlySpan<byte> functionTable = GetFunctionNameTable();
    token = LookAheadToken;
    if (functionTable[(int)token.Id] != 0 || IsCurrentToken((TokenId)4) || IsPlainColumnName())
    {
      if (!ParseObjectName(out functionName))      {
        return false;
      }
      ExtractFunctionExpression created = new ExtractFunctionExpression(RangeFrom(start));
      created.Name = functionName;
      ExtractFunctionExpression function = created;
      if (!ExpectToken((TokenId)11))      {
        return false;
      }
      System.ReadOnlySpan<byte> quantifierTable = GetParseTable14();
      token = LookAheadToken;
      // At most one token from table 14 (ALL or DISTINCT) is skipped before the first argument;
      // DISTINCT is kept on the node.
      if (quantifierTable[(int)token.Id] != 0)
      {
        function.SetDistinct(IsCurrentToken(TokenId.Distinct));
        Advance();
      }
      System.ReadOnlySpan<byte> argumentTable = GetParseTable05();
      token = LookAheadToken;
      // An empty argument list is allowed: if nothing here can start an expression, control goes
      // straight to the closing token 1.
      if (argumentTable[(int)token.Id] != 0 || IsCurrentToken((TokenId)66) || IsCurrentToken((TokenId)4) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
      {
        Expression argument;
        if (!ParseOrExpression(out argument))        {
          return false;
        }
        function.Arguments.Add(argument);
        System.ReadOnlySpan<byte> suffixTable = GetParseTable19();
        token = LookAheadToken;
        // After each argument, one token from table 19 may follow. It is consumed and not
        // recorded.
        if (suffixTable[(int)token.Id] != 0)        {
          Advance();
        }
        while (PeekTokenKind() == TokenId.Comma)        {
          Advance();
          Expression nextArgument;
          if (!ParseOrExpression(out nextArgument))          {
            return false;
          }
          function.Arguments.Add(nextArgument);
          System.ReadOnlySpan<byte> nextSuffixTable = GetParseTable19();
          token = LookAheadToken;
          if (nextSuffixTable[(int)token.Id] != 0)          {
            Advance();
          }
        }
      }
      if (!ExpectToken((TokenId)1))      {
        return false;
      }
      result = function;
      if (IsCurrentToken((TokenId)355))      {
        Advance();
        WindowFrame2 window;
        // Only the window spec is attached to the function node, as its Source.
        if (!ParseWindowSpec(out window))        {
          return false;
        }
        function.Source = window;
      }
      // Each method segment needs a name after token 6. Its argument list is optional, and when
      // present it may be empty, with the same argument test as the function's own arguments.
      while (IsCurrentToken((TokenId)6))      {
        Advance();
        if (!ParseObjectName(out methodName))        {
          return false;
        }
        if (IsCurrentToken((TokenId)11))        {
          Advance();
          System.ReadOnlySpan<byte> methodArgumentTable = GetParseTable05();
          token = LookAheadToken;
          if (methodArgumentTable[(int)token.Id] != 0 || IsCurrentToken((TokenId)66) || IsCurrentToken((TokenId)4) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
          {
            if (!ParseOrExpression(out methodArgument))            {
              return false;
            }
            while (PeekTokenKind() == TokenId.Comma)            {
              Advance();
              if (!ParseOrExpression(out methodArgument))              {
                return false;
              }
            }
          }
          if (!ExpectToken((TokenId)1))          {
            return false;
          }
        }
      }
      if (IsCurrentToken((TokenId)397))      {
        Advance();
        // The return clause takes one of three shapes: a parenthesized list of target clauses,
        // Style followed by a name, or a data type. Any other token after 397 fails the whole
        // item.
        kind = PeekTokenKind();
        if (kind == TokenId.OpenParen)        {
          Advance();
          if (!TryParseTargetClause(out returnColumn))          {
            return false;
          }
          while (PeekTokenKind() == TokenId.Comma)          {
            Advance();
            if (!TryParseTargetClause(out returnColumn))            {
              return false;
            }
          }
          if (!ExpectToken((TokenId)1))          {
            return false;
          }
        }
        else if (kind == TokenId.Style)        {
          Advance();
          if (!ParseObjectName(out styleName))          {
            return false;
          }
        }
        else
        {
          System.ReadOnlySpan<byte> typeTable = GetParseTable28();
          token = LookAheadToken;
          if (typeTable[(int)token.Id] != 0 || (IsCurrentToken((TokenId)7) || IsCurrentToken((TokenId)12) || IsPlainColumnName()) && (!IsColumnAttribute() && !IsCurrentToken((TokenId)361)))
          {
            if (!ParseDataType(out returnType))            {
              return false;
            }
          }
          else
            return false;
        }
        // A Character token may follow any of the three shapes, and it must be followed by token
        // 206 and a name.
        if (PeekTokenKind() == TokenId.Character)        {
          Advance();
          if (!ExpectToken((TokenId)206))          {
            return false;
          }
          if (!ParseObjectName(out characterSetName))          {
            return false;
          }
        }
      }
    }
    else
      return false;
  }
  TeradataExpressionBase expression = result;
  token = Token;
  expression.EndOffset = token.EndOffset;
  return true;
}
/// <summary>
/// A Multiplication token (*) becomes an IdentifierNode that takes its text from StringResolver and its range
/// from that single token. Anything else must pass the table 06 test or one of the start checks,
/// and is then parsed as a possibly aliased expression.
/// </summary>
private bool ParseSelectItem(out Expression result)  {
  result = null;
  if (PeekTokenKind() == TokenId.Multiplication)  {
    Advance();
    result = new IdentifierNode(StringResolver.GetString(-322505900), Token.TextRange);
  }
  else
  {
    System.ReadOnlySpan<byte> itemTable = GetParseTable06();
    if (itemTable[(int)LookAheadToken.Id] != 0 || IsCurrentToken((TokenId)66) || IsCurrentToken((TokenId)4) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
    {
      Expression item;
      if (!ParseAliasedExpression(out item))      {
        return false;
      }
      result = item;
    }
    else
      return false;
  }
  // Both branches either assign result or return false before this line, so result is not null
  // here.
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// The checks run in a fixed order, and the first match wins: Create, the select-start table, the
/// insert, update and delete keywords with their short forms, a switch over the other main
/// keywords, Begin or End, Modify, Initiate and Replace, and finally the keyword table handled by
/// ParseOtherStatement. A token that matches none of them fails without consuming input.
/// </summary>
private bool ParseStatement2(out Statement result)  {
  result = null;
  TokenId kind;
  bool isMatch;
  TokenId innerKind;
  Token token;
  if (PeekTokenKind() == TokenId.Create)  {
    Statement createStatement;
    if (!ParseCreateStatement(out createStatement))    {
      return false;
    }
    result = createStatement;
  }
  else
  {
    System.ReadOnlySpan<byte> selectTable = GetSelectStartTable();
    token = LookAheadToken;
    // This table check runs before the keyword switch below, so any token in the select-start
    // table is parsed as a select even if a case below also names it.
    if (selectTable[(int)token.Id] != 0)
    {
      SubquerySelectStatement selectStatement;
      if (!ParseExecuteStatement(out selectStatement))      {
        return false;
      }
      result = selectStatement;
    }
    else
    {
      kind = PeekTokenKind();
      if (kind == TokenId.Insert || kind == TokenId.Ins)
      {
        isMatch = true;
      }
      else
      {
        isMatch = false;
      }
      if (isMatch)
      {
        TeradataInsertStatement insertStatement;
        if (!ParseInsertStatement(out insertStatement))        {
          return false;
        }
        result = insertStatement;
      }
      else
      {
        kind = PeekTokenKind();
        if (kind == TokenId.Update || kind == TokenId.Upd)
        {
          isMatch = true;
        }
        else
        {
          isMatch = false;
        }
        if (isMatch)
        {
          TeradataUpdateStatement updateStatement;
          if (!ParseUpdateStatement(out updateStatement))          {
            return false;
          }
          result = updateStatement;
        }
        else
        {
          kind = PeekTokenKind();
          if (kind == TokenId.Delete || kind == TokenId.Del)
          {
            isMatch = true;
          }
          else
          {
            isMatch = false;
          }
          if (isMatch)
          {
            DeleteStatement3 deleteStatement;
            if (!ParseDeleteStatement(out deleteStatement))            {
              return false;
            }
            result = deleteStatement;
          }
          else
          {
            kind = PeekTokenKind();
            switch (kind)
            {
            case TokenId.Drop:
              DropStatementNode dropStatement;
              if (!ParseDropStatement(out dropStatement))              {
                return false;
              }
              result = dropStatement;
              break;
            case TokenId.Explain:
              StatementWrapper explainStatement;
              if (!ParseEmbeddedStatement(out explainStatement))              {
                return false;
              }
              result = explainStatement;
              break;
            case TokenId.Alter:
              Parser.TSQL.Base.AlterTableStatement alterStatement;
              if (!ParseAlterStatement(out alterStatement))              {
                return false;
              }
              result = alterStatement;
              break;
            case TokenId.Help:
              HelpStatement2 helpStatement;
              if (!ParseHelpStatement(out helpStatement))              {
                return false;
              }
              result = helpStatement;
              break;
            case TokenId.Show:
              HelpStatement showStatement;
              if (!ParseShowStatement(out showStatement))              {
                return false;
              }
              result = showStatement;
              break;
            case TokenId.Call:
              TeradataBlockStatement2 callStatement;
              if (!TryParseDefinitionClause(out callStatement))              {
                return false;
              }
              result = callStatement;
              break;
            case TokenId.Merge:
              MergeStatement5 mergeStatement;
              if (!ParseMergeStatement(out mergeStatement))              {
                return false;
              }
              result = mergeStatement;
              break;
            case TokenId.Set:
              SetStatement4 setStatement;
              if (!ParseSetStatement(out setStatement))              {
                return false;
              }
              result = setStatement;
              break;
            case TokenId.Collect:
              CollectStatisticsStatement collectStatement;
              if (!TryParseCollectStatistics(out collectStatement))              {
                return false;
              }
              result = collectStatement;
              break;
            default:
              innerKind = PeekTokenKind();
              // Begin and End, and their short forms BT and ET, share one parser, which decides
              // between them itself.
              if (innerKind == TokenId.Begin || innerKind == TokenId.End || innerKind == TokenId.Bt || innerKind == TokenId.Et)
              {
                isMatch = true;
              }
              else
              {
                isMatch = false;
              }
              if (isMatch)
              {
                BlockNode3 blockStatement;
                if (!TryParseBeginOrEndStatement(out blockStatement))                {
                  return false;
                }
                result = blockStatement;
              }
              else
              {
                innerKind = PeekTokenKind();
                switch (innerKind)
                {
                case TokenId.Modify:
                  CreateUserStatement modifyStatement;
                  if (!ParseUserObjectSpec(out modifyStatement))                  {
                    return false;
                  }
                  result = modifyStatement;
                  break;
                case TokenId.Initiate:
                  InitiateAnalysisStatement initiateStatement;
                  if (!ParseInitiateStatement(out initiateStatement))                  {
                    return false;
                  }
                  result = initiateStatement;
                  break;
                case TokenId.Replace:
                  Statement replaceStatement;
                  if (!ParseReplaceStatement(out replaceStatement))                  {
                    return false;
                  }
                  result = replaceStatement;
                  break;
                default:
                  // This is the last resort. Keywords in this table go to the general
                  // other-statement parser, and any other token ends the statement parse with
                  // failure.
                  System.ReadOnlySpan<byte> keywordTable = GetKeywordBitmaskB();
                  token = LookAheadToken;
                  if (keywordTable[(int)token.Id] != 0)
                  {
                    AlterObjectStatement otherStatement;
                    if (!ParseOtherStatement(out otherStatement))                    {
                      return false;
                    }
                    result = otherStatement;
                  }
                  else
                    return false;
                  break;
                }
              }
              break;
            }
          }
        }
      }
    }
  }
  // The trailing Semicolon is optional. When present it is consumed here, so the statement's end
  // offset covers it and the next call starts at the following statement.
  if (PeekTokenKind() == TokenId.Semicolon)
  {
    Advance();
    Statement terminated = result;
    token = Token;
    terminated.EndOffset = token.EndOffset;
  }
  Statement finished = result;
  token = Token;
  finished.EndOffset = token.EndOffset;
  return true;
}
/// <summary>
/// Parses statements until token 98 is next, which is the same token that closes the CASE, DECODE
/// and sample forms. The closing token is not consumed here. If token 98 is already next, the
/// result is an empty list. The first failing statement makes the whole list fail, and the
/// statements parsed before it are still in the out list.
/// </summary>
private bool ParseStatementList(out System.Collections.Generic.List<Parser.Teradata.Ast.Statement> statements)  {
  statements = new System.Collections.Generic.List<Statement>();
  while (!IsCurrentToken((TokenId)98))
  {
    Statement statement;
    if (!ParseStatement2(out statement))
    {
      return false;
    }
    statements.Add(statement);
  }
  return true;
}
/// <summary>
/// Always succeeds and consumes exactly one token of any kind, storing its text and range as a
/// string literal. The caller must make sure a suitable token is next.
/// </summary>
private bool ParseNameToken(out StringLiteral2 result)  {
  result = null;
  Advance();
  result = new StringLiteral2(TokenText, Token.TextRange);
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// The opening token is consumed without being checked, so callers must already have matched it.
/// After the select statement, token 1 must close the group.
/// </summary>
private bool ParseParenthesizedObject(out WrappedExpression3 result)  {
  result = new WrappedExpression3(LookAheadToken.TextRange);
  Advance();
  SubqueryExpression query;
  if (!ParseSelectStatement(out query))  {
    return false;
  }
  result.Operand = query;
  if (!ExpectToken((TokenId)1))  {
    return false;
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
/// <summary>
/// The leading keyword is consumed without being checked, then at least one comma-separated
/// expression goes into LeftExpressions. An optional By list goes into RightExpressions. For
/// example, the input a , b By c gives two left items and one right item.
/// </summary>
private bool ParseWindowClause(out ExpressionListPairNode result)  {
  result = new ExpressionListPairNode(LookAheadToken.TextRange);
  Advance();
  Expression expression;
  if (!ParseOrExpression(out expression))  {
    return false;
  }
  result.LeftExpressions.Add(expression);
  while (PeekTokenKind() == TokenId.Comma)  {
    Advance();
    Expression nextExpression;
    if (!ParseOrExpression(out nextExpression))    {
      return false;
    }
    result.LeftExpressions.Add(nextExpression);
  }
  if (PeekTokenKind() == TokenId.By)  {
    Advance();
    Expression byExpression;
    if (!ParseOrExpression(out byExpression))    {
      return false;
    }
    result.RightExpressions.Add(byExpression);
    while (PeekTokenKind() == TokenId.Comma)    {
      Advance();
      Expression nextByExpression;
      if (!ParseOrExpression(out nextByExpression))      {
        return false;
      }
      result.RightExpressions.Add(nextByExpression);
    }
  }
  result.EndOffset = Token.EndOffset;
  return true;
}
}
