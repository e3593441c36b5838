/*
 * The running state of ExpandIntervalArithmetic, passed by reference to each AppendArgument call:
 * whether the interval parts are negated, the text range of the new nodes, and the expression
 * built so far.
 */
using Parser.Base;

internal struct FunctionArgumentState
{
    internal bool hasValue;
    internal TextRange range;
    internal Parser.Omni.Ast.Expression expression;
}
