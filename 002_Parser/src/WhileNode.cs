/*
 * DB2 WHILE loop node with optional start and end labels, a loop condition and a body of
 * statements. ToOmniWhile converts it to an Omni While; AcceptChildren walks the label, the
 * condition, the end label and then the body.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Db2Ast = Parser.Db2.Ast;
using OmniAst = Parser.Omni.Ast;

internal sealed class WhileNode : Db2Ast.Statement, ILabelableStatement
{
    void ILabelableStatement.SetLabel(IdentifierExpression label) => Label = label;

    private OwnedList<Db2Ast.Statement> _statements;
    private IdentifierExpression _label;
    private Db2Ast.Expression _condition;
    private IdentifierExpression _endLabel;

    public WhileNode(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Body statements whose AsOmniStatement returns null are dropped, keeping the others' order.
    /// </summary>
    internal OmniAst.While ToOmniWhile()
    {
        var result = new OmniAst.While(TextRange)
        {
            Expression = Condition?.AsOmniExpression(),
            Statements = Statements
                .Select(statement => statement.AsOmniStatement())
                .Where(statement => statement != null)
                .ToArray(),
            EndLabel = EndLabel?.ToOmniIdentifier()
        };
        if (Label is not null)
            result.Label = new OmniAst.Label(Label.TextRange) { Name = Label.ToOmniIdentifier() };
        return result;
    }

    [Child] internal IdentifierExpression Label
    {
        get => _label;
        set { _label = value; value?.SetParentNode(this); }
    }

    [Child] internal Db2Ast.Expression Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [Child] internal IdentifierExpression EndLabel
    {
        get => _endLabel;
        set { _endLabel = value; value?.SetParentNode(this); }
    }

    [Child] internal OwnedList<Db2Ast.Statement> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _statements ??= new OwnedList<Db2Ast.Statement>(this);
    }

    public override string NodeName => nameof(WhileNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Label is not null)
            visitor.Visit(Label);
        if (Condition is not null)
            visitor.Visit(Condition);
        if (EndLabel is not null)
            visitor.Visit(EndLabel);
        foreach (Db2Ast.Statement statement in Statements)
        {
            if (statement is not null)
                visitor.Visit(statement);
        }
        base.AcceptChildren(ref visitor);
    }
}
