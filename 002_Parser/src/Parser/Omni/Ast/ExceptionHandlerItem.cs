/*
 * One exception handler, made of the exception names it lists and the statements it holds. Names
 * and statements are linked to this item when initialized. Traversal visits every non-null
 * exception name before any statement, then the base node's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ExceptionHandlerItem : AstNode
{
    private FullName[] _exceptionNames;
    private Statement[] _statements;

    public ExceptionHandlerItem(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public FullName[] ExceptionNames
    {
        get => _exceptionNames;
        init
        {
            // ExceptionNames may be null or hold null entries; both are skipped when linking and
            // when visiting.
            _exceptionNames = value;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    [Child]
    public Statement[]? Statements
    {
        get => _statements;
        init
        {
            // The null-forgiving assignment lets a null Statements value be stored; AcceptChildren
            // checks for it before iterating.
            _statements = value!;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ExceptionHandlerItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ExceptionNames != null)
            foreach (var child in ExceptionNames)
                if (child != null)
                    visitor.Visit(child);

        if (Statements != null)
            foreach (var child in Statements)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
