/*
 * Abstract base that groups specific function expressions under BaseFunctionExpression without
 * adding any members.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public abstract class SpecificFunction(TextRange textRange) : BaseFunctionExpression(textRange);
