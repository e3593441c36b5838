/*
 * Builds the constant Omni literals that the T-SQL <-> Omni converters insert where the source
 * has none: the integers 0 and 1 (for example 0 - x for a unary minus, CASE ... THEN 1 ELSE 0) and
 * the empty string '' (the omitted third argument of REPLACE). Each call gives a new node with the
 * given range.
 */
using Parser.Base;

internal static class LiteralFactory
{
    internal static Parser.Omni.Ast.IntegerLiteral CreateIntegerZero(TextRange textRange) => new("0", textRange);

    internal static Parser.Omni.Ast.IntegerLiteral CreateIntegerOne(TextRange textRange) => new("1", textRange);

    internal static Parser.Omni.Ast.StringLiteral CreateString(TextRange textRange) => new("''", textRange);
}
