/*
 * Reports the warehouse limitations found in a parsed script as a de-duplicated list of strings.
 * The public entry parses the text or takes a parsed unit, then joins the base-dialect analyzer's
 * findings with five per-statement detectors. Each detector returns zero or more labels for one
 * top-level statement. Two of them search that statement's whole subtree rather than only the
 * statement itself.
 */
using System;
using System.Collections.Frozen;
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util;

namespace Parser.TSQL.Synapse.Analyzer;

public static class FabricWarehouseAnalyzer
{
  /// <summary>
  /// Membership is case-insensitive because of OrdinalIgnoreCase, so a name matches in any casing.
  /// </summary>
  private static readonly FrozenSet<string> _unsupportedSystemCalls = new[]
  {
    StringResolver.GetString(-322486230), StringResolver.GetString(-322486191), StringResolver.GetString(-322486164),
    StringResolver.GetString(-322485359), StringResolver.GetString(-322485319), StringResolver.GetString(-322485289),
    StringResolver.GetString(-322485258), StringResolver.GetString(-322485479), StringResolver.GetString(-322485452),
    StringResolver.GetString(-322485420), StringResolver.GetString(-322485391), StringResolver.GetString(-322485616)
  }.ToFrozenSet(System.StringComparer.OrdinalIgnoreCase);

  public static string[] DetectLimitations(string sql)
  {
    // Api.ParseScript throws TranspilationException on syntax errors, so this overload throws
    // where the unit overload would return an empty array.
    return DetectLimitations(Api.ParseScript(sql));
  }

  public static string[] DetectLimitations(BaseCompilationUnit? unit)
  {
    // A null or syntactically broken unit yields no findings rather than partial ones.
    if (unit == null || unit.HasSyntaxErrors)
      return [];

    var errs = new System.Collections.Generic.List<string>();

    // The base analyzer's findings come first, followed by each statement's findings in statement
    // order.
    errs.AddRange(Parser.TSQL.Base.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(unit));

    foreach (var stmt in unit.Statements)
    {
      errs.AddRange(DetectPairStatementTarget(stmt));
      errs.AddRange(DetectGlobalTempTable(stmt));
      errs.AddRange(DetectLocalTempTable(stmt));
      errs.AddRange(DetectResultSetCaching(stmt));
      errs.AddRange(DetectUnsupportedSystemCalls(stmt));
    }

    // Detectors can report the same label for several statements, and this collapses the repeats
    // to one entry each.
    return errs.Distinct().ToArray();
  }

  private static System.Collections.Generic.IEnumerable<string> DetectResultSetCaching(AstNode a)
  {
    // One label is produced per matching SET anywhere in the subtree; the final Distinct in
    // DetectLimitations reduces them to one.
    return a.GetAllChildrenRecursivelyOfType<SetStatement>()
      .Where(b => b.GetSetKind() == SetType.ResultSetCaching).Select(_ => nameof(SetType.ResultSetCaching));
  }

  private static System.Collections.Generic.IEnumerable<string> DetectPairStatementTarget(AstNode a)
  {
    // Only a top-level PairStatement is checked, and its left side is searched as raw text for
    // either resolved substring.
    return a is PairStatement stmt &&
           stmt.Left.AsString.ContainsAnyOf([StringResolver.GetString(-322550348), StringResolver.GetString(-322509685)])
      ? [StringResolver.GetString(-322550356)]
      : [];
  }

  private static System.Collections.Generic.IEnumerable<string> DetectGlobalTempTable(AstNode a)
  {
    // This applies the same two-substring text search as DetectPairStatementTarget, but to the
    // created table's name.
    return a is CreateTableStatement6 stmt &&
           stmt.TableName.AsString.ContainsAnyOf([StringResolver.GetString(-322550348), StringResolver.GetString(-322509685)])
      ? [StringResolver.GetString(-322485540)]
      : [];
  }

  private static System.Collections.Generic.IEnumerable<string> DetectLocalTempTable(AstNode a)
  {
    // The rule matches only a name with no schema part whose object name begins with '#'. A
    // schema-qualified name never matches, even if it begins with '#'.
    return a is CreateTableStatement6 { TableName: { } tbl } && !tbl.HasSchema() && tbl.GetObjectName4().StartsWith('#')
      ? [StringResolver.GetString(-322485582)]
      : [];
  }

  private static System.Collections.Generic.IEnumerable<string> DetectUnsupportedSystemCalls(AstNode a)
  {
    // Names are upper-cased before Distinct, so "is_x" and "IS_x" are reported once as "IS_X". The
    // Select cannot see a null name because IsUnsupportedSystemCall already filtered those out.
    return a.GetAllChildrenRecursivelyOfType<TableSourceNode>()
      .Where(IsUnsupportedSystemCall)
      .Select(x => x.TableReference.Name.ToDottedName().ToUpper())
      .Distinct();
  }

  private static bool IsUnsupportedSystemCall(TableSourceNode a)
  {
    var name = a.TableReference?.Name?.ToDottedName();
    if (name == null)
      return false;

    // Besides the fixed set, any dotted name starting with "IS_" in any casing counts as
    // unsupported.
    return _unsupportedSystemCalls.Contains(name) || name.StartsWith("IS_", System.StringComparison.OrdinalIgnoreCase);
  }
}
