/*
 * Holds the parsed parts of an alter-message-type-validation statement. It keeps a validation kind
 * as a plain value and two child nodes, a name and a quoted string, which are linked back to this
 * node when assigned. AcceptChildren gives the visitor Target, then Setting, skipping empty slots,
 * and then lets the base Statement visit whatever it owns.
 */
using System.Collections.Immutable;

using Parser.Base;
using Parser.TSQL.Base.Ast;

using Parser.TSQL.Base;

internal sealed class AlterMessageTypeValidationStatement : Statement
{
    /// <summary>
    /// This is a plain value, not a child, so it is never given a parent and AcceptChildren never
    /// visits it.
    /// </summary>
    private AlterMessageTypeValidationType validationType__;
    private SimpleName _target;
    private QuotedStringLiteral _setting;

    public AlterMessageTypeValidationStatement(TextRange range) : base(range)
    {
    }

    internal AlterMessageTypeValidationType GetValidationType()
    {
        return validationType__;
    }

    internal void SetValidationType(AlterMessageTypeValidationType value)
    {
        validationType__ = value;
    }

    [Child()]
    internal SimpleName Target
    {
        get => _target;
        set
        {
            _target = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal QuotedStringLiteral Setting
    {
        get => _setting;
        set
        {
            _setting = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    public override string NodeName
        => StringResolver.GetString(-322552942);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Setting != null)
        {
            visitor.Visit(Setting);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
