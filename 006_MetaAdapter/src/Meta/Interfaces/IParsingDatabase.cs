/*
 * Extends a database adapter with views, procedures and functions. Their DDL is fetched from the
 * server, kept in one collection per kind, and turned into alter and drop statements. Support
 * flags tell callers which kinds the engine offers.
 */
using Meta.Model;

namespace Meta.Interfaces;

public interface IParsingDatabase : IDatabase
{
  bool SupportsViews { get; }
  bool SupportsTriggers { get; }
  bool SupportsFunctions { get; }
  bool SupportsProcedures { get; }

  /// <summary>
  /// Each kind follows the same pattern: a collection with its count, find, clear, add by item or
  /// by name, get-or-add, an async DDL fetch, and alter and drop DDL builders.
  /// </summary>
  IEnumerable<View> Views { get; }
  int ViewCount { get; }
  View? FindView(QualifiedName name);
  void ClearViews();
  void AddView(View item);
  View AddView(QualifiedName name);
  View GetOrAddView(QualifiedName name);

  Task FetchViewsDdl();
  string? GetAlterViewDdl(View item);
  string? DropViewDdl(QualifiedName name);

  IEnumerable<Procedure> Procedures { get; }
  int ProcedureCount { get; }
  Procedure? FindProcedure(QualifiedName name);
  void ClearProcedures();
  void AddProcedure(Procedure item);
  Procedure AddProcedure(QualifiedName name);
  Procedure GetOrAddProcedure(QualifiedName name);

  Task FetchProceduresDdl();
  string? GetAlterProcedureDdl(Procedure item);
  string? DropProcedureDdl(QualifiedName name);

  IEnumerable<Function> Functions { get; }
  int FunctionCount { get; }
  Function? FindFunction(QualifiedName name);
  void ClearFunctions();
  void AddFunction(Function item);
  Function AddFunction(QualifiedName name);
  Function GetOrAddFunction(QualifiedName name);

  Task FetchFunctionsDdl();
  string? GetAlterFunctionDdl(Function item);
  string? DropFunctionDdl(QualifiedName name);

  Task FetchTriggersDdl();

  /// <summary>
  /// This calls only the procedure, view and function clear methods, so tables, triggers and the
  /// other IDatabase collections are left as they are.
  /// </summary>
  public void ClearAll()
  {
    ClearProcedures();
    ClearViews();
    ClearFunctions();
  }
}
