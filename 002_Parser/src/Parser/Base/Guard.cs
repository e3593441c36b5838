/*
 * Checks that a collection holds exactly one element of an expected type.
 */
using System.Collections.Generic;
using Parser.Base.Interfaces.Ast;

namespace Parser.Base;

public static class Guard
{
    /// <summary>
    /// A null, empty, multi-element or wrongly typed array throws TranspilationException with the
    /// given message, or with "&lt;TypeName&gt; is expected" when none is given.
    /// </summary>
    public static TExpected EnsureSingleElementOfType<TExpected>(object[] collection, string? exceptionMessage = null)
    {
        if (collection is { Length: 1 }
            && collection[0] is TExpected expected)
            return expected;

        exceptionMessage ??= typeof(TExpected).Name + " is expected";
        throw new TranspilationException(exceptionMessage);
    }

    /// <summary>
    /// Node-list form that returns null instead of throwing on any mismatch.
    /// </summary>
    public static TExpected? EnsureSafeSingleElementOfType<TExpected>(IReadOnlyList<AstNode> collection, string? exceptionMessage = null)
        where TExpected : AstNode
    {
        if (collection is { Count: 1 }
            && collection[0] is TExpected expected)
            return expected;

        return null;
    }
}
