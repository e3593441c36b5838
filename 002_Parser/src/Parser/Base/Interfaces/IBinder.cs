/*
 * What the transformations ask of a dialect's binder: bind a compilation unit or one statement
 * node, open a child binding context, and reach its context manager.
 */
using Parser.Base.Binding;

namespace Parser.Base.Interfaces;

public interface IBinder
{
    BaseContextManager Context { get; }

    bool Bind(BaseCompilationUnit unit);

    bool Bind(AstNode statementNode);

    void EnterChildContext();
}
