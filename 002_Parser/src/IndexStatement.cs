/*
 * A Teradata CREATE INDEX, CREATE JOIN INDEX or CREATE HASH INDEX statement: the indexed table
 * (SecondaryColumn, the name after ON) and the index columns (Columns). The binder resolves the
 * table and then the columns against it.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class IndexStatement : Parser.Teradata.Ast.Statement
{
    private QualifiedNameExpression? _secondaryColumn;
    private OwnedList<QualifiedNameExpression>? _columns;

    public IndexStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal QualifiedNameExpression? SecondaryColumn
    {
        get => _secondaryColumn;
        set { _secondaryColumn = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<QualifiedNameExpression> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new OwnedList<QualifiedNameExpression>(this);
    }

    public override string NodeName => nameof(IndexStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SecondaryColumn is not null)
            visitor.Visit(SecondaryColumn);
        if (_columns is not null)
        {
            foreach (var column in _columns)
            {
                if (column is not null)
                    visitor.Visit(column);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
