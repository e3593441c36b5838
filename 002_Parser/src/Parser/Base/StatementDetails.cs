/*
 * Pairs a parsed statement with an optional parameter signature list, null by default.
 */
namespace Parser.Base
{
    public sealed record StatementDetails(
        Parser.Base.Interfaces.Ast.IStatement Statement,
        System.Collections.Generic.IReadOnlyList<ParameterSignatureInfo>? ParameterSignature = null);
}
