/*
 * Parses script text with the Synapse lexer and the T-SQL clause parser. The overloads chain: the
 * three-output version reports failure as a ResultTuple, and the others turn that failure into an
 * exception.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Util;

namespace Parser.TSQL.Synapse;

public static class Api
{
  public static BaseCompilationUnit ParseScript(string sql)
  {
    var res = ParseScript(sql, out _);
    return res;
  }

  public static BaseCompilationUnit ParseScript(string sql, out BaseLexer lex)
  {
    var res = ParseScript(sql, out lex, out var unit);
    // The exception message describes only the first syntax error.
    if (res.Failed) throw new TranspilationException(res.ErrorMessage);

    return unit;
  }

  public static ResultTuple ParseScript(string sql, out BaseLexer lex, out BaseCompilationUnit unit)
  {
    lex = new SynapseLexer(sql, false);
    // The unit is assigned even when parsing fails, so callers of this overload receive the
    // partial unit alongside the failure.
    unit = new TSqlClauseParser(lex).Parse();

    if (unit.SyntaxErrors.Count != 0)
      return ResultTuple.Failure(Parser.Base.Helper.DescribeFirstError(unit.SyntaxErrors, sql), "Synapse.ParseScript");

    return ResultTuple.Success;
  }

  public static TestRunContext GetTestRunContext(Statement statement)
  {
    return TestParameterBuilder3.BuildRunContext(statement);
  }
}
