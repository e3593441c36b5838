/*
 * A Db2 OPEN of a cursor: its name and the USING arguments. ToOpenCursor turns it into an Omni OpenCursor.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class OpenCursorStatement : Parser.Db2.Ast.Statement
{
    private QualifiedName2 _cursorName;
    private OwnedList<Parser.Db2.Ast.Expression> _parameters;

    public OpenCursorStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal QualifiedName2 CursorName
    {
        get => _cursorName;
        set
        {
            _cursorName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<Parser.Db2.Ast.Expression> Parameters => _parameters ??= new OwnedList<Parser.Db2.Ast.Expression>(this);

    /// <summary>
    /// The cursor name is converted through ToOmniFullName. Each USING argument, in order, is
    /// converted with AsOmniExpression and wrapped by FunctionCallParameter.Build. With no
    /// arguments the Omni Parameters is an empty array, because reading Parameters creates the
    /// list.
    /// </summary>
    internal Parser.Omni.Ast.OpenCursor ToOpenCursor() => new(TextRange)
    {
        Cursor = CursorName.ToOmniFullName(),
        Parameters = Parameters.Select(p => Parser.Omni.Ast.FunctionCallParameter.Build(p.AsOmniExpression())).ToArray(),
    };

    public override string NodeName => nameof(OpenCursorStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CursorName != null)
            visitor.Visit(CursorName);
        // Reading Parameters here creates the list if absent. Null entries are skipped, and the
        // cursor name is visited first.
        foreach (var item in Parameters)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
