/*
 * Converts a table-valued function reference from Omni to the TSQL TripleOperandNode: the call in
 * Target, the alias in First and its one column name, if any, in Second. The reverse is
 * ToOmniFunctionTableReference, which reads the same slots. STRING_SPLIT (string, separator
 * [, enable_ordinal]) goes to Omni as a standard call with its arguments in order.
 */
internal partial class AstConverter
{
    private TripleOperandNode ConvertFunctionTableReferenceCore(Parser.Omni.Ast.FunctionTableReference node)
    {
        return new TripleOperandNode(node.TextRange)
        {
            Target = ToInternalStandardFunction(node.Function),
            First = ToTsqlIdentifier(node.Alias?.Identifier),
            Second = node.Alias?.Columns is { Length: > 0 } columns ? ToTsqlIdentifier(columns[0]) : null,
        };
    }

    private Parser.Omni.Ast.StandardFunctionExpression ToOmniStringSplit(AssignmentNode3 node)
    {
        Parser.Omni.Ast.Expression?[] arguments = [ToOmniExpression(node.First), ToOmniExpression(node.Second), ToOmniExpression(node.Third)];
        var result = Parser.Omni.Ast.StandardFunctionExpression.Build("STRING_SPLIT", arguments.Where(a => a != null).ToArray()!);
        return result;
    }
}
