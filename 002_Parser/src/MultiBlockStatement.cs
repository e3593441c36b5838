/*
 * Statement node with two single SimpleName children, leading and trailing, plus two lazily
 * created lists: one of SimpleName entries and one of quoted-string annotations. Single children
 * are parented in their setters, and list entries belong to OwnedLists created with this node as
 * owner. AcceptChildren visits the leading child, then the trailing child, then every list entry,
 * then the annotations, so the trailing child is reached before the list.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class MultiBlockStatement : Statement
{
    /// <summary>
    /// Both lists stay null until their property is first read.
    /// </summary>
    private OwnedList<SimpleName>? _statements;

    private OwnedList<QuotedStringLiteral>? _annotations;

    private SimpleName? _leadingStatement;

    private SimpleName? _trailingStatement;

    public MultiBlockStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal SimpleName? LeadingStatement
    {
        get => _leadingStatement;
        set { _leadingStatement = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName? TrailingStatement
    {
        get => _trailingStatement;
        set { _trailingStatement = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<SimpleName> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)] get =>
            _statements ??= new OwnedList<SimpleName>(this);
    }

    [Child]
    internal OwnedList<QuotedStringLiteral> Annotations
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)] get =>
            _annotations ??= new OwnedList<QuotedStringLiteral>(this);
    }


    public override string NodeName => "Semantic Individual Privill Statement Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeadingStatement != null)
        {
            visitor.Visit(LeadingStatement);
        }

        if (TrailingStatement != null)
        {
            visitor.Visit(TrailingStatement);
        }

        // Reading Statements here creates the list on a first walk; null entries are skipped in
        // both loops.
        if (Statements != null)
        {
            foreach (SimpleName item in Statements)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        if (Annotations != null)
        {
            foreach (QuotedStringLiteral item in Annotations)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
