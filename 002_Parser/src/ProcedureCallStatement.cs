/*
 * A DB2 statement node holding a procedure's qualified name and its argument expressions, and
 * converting itself to an Omni procedure call. Conversion maps the name through ToOmniFullName and
 * wraps each argument in a parameter that keeps the argument's own text range. Visiting goes name
 * first, then arguments.
 */
using Parser.Base;
using System.Linq;
using System.Runtime.CompilerServices;

internal sealed class ProcedureCallStatement(TextRange range) : Parser.Db2.Ast.Statement(range)
{
    private OwnedList<Parser.Db2.Ast.Expression>? _arguments;
    private QualifiedName2? _procedureName;

    /// <summary>
    /// ProcedureName must be set before this is called. Arguments keep list order: arguments a and
    /// b yield two parameters in that order, and an empty list yields an empty array. Null entries
    /// are not skipped here the way they are when visiting.
    /// </summary>
    internal Parser.Omni.Ast.ProcedureCall ToOmniProcedureCall()
    {
        return new Parser.Omni.Ast.ProcedureCall(TextRange)
        {
            ProcedureName = ProcedureName!.ToOmniFullName(),
            Parameters = Arguments
                .Select(argument => new Parser.Omni.Ast.ProcedureCallParameter(argument.TextRange)
                {
                    Expression = argument.AsOmniExpression()
                })
                .ToArray()
        };
    }

    [Parser.Base.Child]
    internal QualifiedName2? ProcedureName
    {
        get { return _procedureName; }
        set
        {
            _procedureName = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<Parser.Db2.Ast.Expression> Arguments
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _arguments ??= new OwnedList<Parser.Db2.Ast.Expression>(this); }
    }

    public override string NodeName => StringResolver.GetString(-322511765);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ProcedureName != null)
            visitor.Visit(ProcedureName);

        if (Arguments != null)
        {
            foreach (var child in Arguments)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
