using Parser.Base;

internal sealed class ArgumentsNode : Parser.Teradata.Ast.Expression
{
    private OwnedList<Parser.Teradata.Ast.Expression> _LeftArguments;
    private OwnedList<Parser.Teradata.Ast.Expression> _RightArguments;
    private Parser.Teradata.Ast.Expression _Head;

    public ArgumentsNode(TextRange textRange) : base(textRange) { }

    [Child] internal Parser.Teradata.Ast.Expression Head { get => _Head; set { _Head = value; value?.SetParentNode(this); } }
    [Child] internal OwnedList<Parser.Teradata.Ast.Expression> LeftArguments { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _LeftArguments ?? (_LeftArguments = new OwnedList<Parser.Teradata.Ast.Expression>(this)); }
    [Child] internal OwnedList<Parser.Teradata.Ast.Expression> RightArguments { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _RightArguments ?? (_RightArguments = new OwnedList<Parser.Teradata.Ast.Expression>(this)); }

    // A searched CASE: each WHEN condition, its THEN result, the ELSE result in Head.
    public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.SearchedCaseExpression(TextRange)
    {
        Expressions = LeftArguments.Select(a => a.AsOmniExpression()).ToArray(),
        Results = RightArguments.Select(a => a.AsOmniExpression()).ToArray(),
        ElseResult = Head?.AsOmniExpression(),
    };
    public override string NodeName => "BetweenPredicate";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Head != null) visitor.Visit(Head);
        if (LeftArguments != null)
        {
            var _loop_ = LeftArguments;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        if (RightArguments != null)
        {
            var _loop_ = RightArguments;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
