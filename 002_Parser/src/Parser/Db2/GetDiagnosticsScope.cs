/*
 * Diagnostics area scope, where None is zero and is distinct from an explicit Current or Stacked.
 */
namespace Parser.Db2;

internal enum GetDiagnosticsScope
{
    None,
    Current,
    Stacked
}
