/*
 * Represents opening a named cursor with arguments and a Global flag. The cursor name and each
 * non-null argument are linked to this node and visited in that order. The flag is not visited.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpenCursor : Statement
{
    private readonly bool global;

    private FullName cursor;

    /// <summary>
    /// Starts as an empty array, so a statement with no arguments still has a non-null Parameters.
    /// Only an explicit null in the initializer makes it null.
    /// </summary>
    private FunctionCallParameter[] parameters = Array.Empty<FunctionCallParameter>();

    public OpenCursor(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName Cursor
    {
        get => cursor;
        init
        {
            cursor = value;
            value?.SetParentNode(this);
        }
    }

    public bool Global
    {
        get => global;
        init => global = value;
    }

    [Child]
    public FunctionCallParameter[] Parameters
    {
        get => parameters;
        init
        {
            parameters = value;
            if (value != null)
            {
                foreach (FunctionCallParameter i in value)
                    i?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(OpenCursor);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Cursor != null)
            visitor.Visit(Cursor);
        // This null check still matters, because the initializer can assign null.
        if (Parameters != null)
        {
            foreach (FunctionCallParameter child in Parameters)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
