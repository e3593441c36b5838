/*
 * A Teradata CREATE or REPLACE PROCEDURE statement: the procedure's name (Schema), its
 * parameters (Options) and its body statement (Body). The binder declares the name, enters a
 * scope, declares each parameter and binds the body.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class RoutineStatement : Parser.Teradata.Ast.Statement
{
    private QualifiedNameExpression? _schema;
    private OwnedList<ParameterDeclaration2>? _options;
    private Parser.Teradata.Ast.Statement? _body;

    public RoutineStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal QualifiedNameExpression? Schema
    {
        get => _schema;
        set { _schema = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<ParameterDeclaration2> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _options ??= new OwnedList<ParameterDeclaration2>(this);
    }

    [Child]
    internal Parser.Teradata.Ast.Statement? Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(RoutineStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Schema is not null)
            visitor.Visit(Schema);
        if (_options is not null)
        {
            foreach (var option in _options)
            {
                if (option is not null)
                    visitor.Visit(option);
            }
        }
        if (Body is not null)
            visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
