/*
 * Statement with a text range and a scope that AssignScope sets once, throwing if one is already
 * assigned.
 */
using System;
using Parser.Base.Binding;

namespace Parser.Base.Interfaces.Ast;

public interface IStatement
{
    Scope? Scope { get; set; }

    Scope AssignScope(Scope scope)
    {
        if (Scope is not null)
            throw new Exception("Scope is already assigned");

        Scope = scope;
        return scope;
    }

    TextRange TextRange { get; }
}
