/*
 * Statement that declares a function; ReturnsArray is false unless an implementation overrides it.
 */
using Parser.Base.Interfaces;

namespace Parser.Base.Interfaces.Ast;

public interface ICreateFunction : IObjectDeclaration, IStatement
{
    bool ReturnsDataSet { get; }

    bool ReturnsArray => false;
}
