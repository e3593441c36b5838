/*
 * A single-part name written in quotes or brackets; the T-SQL converters turn it into a bracketed
 * name and back.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class QuotedIdentifier(TextRange textRange) : Identifier(textRange)
{
    public override string NodeName => nameof(QuotedIdentifier);
}
