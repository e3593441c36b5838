/*
 * Statement node pairing an enabled flag with an optional qualified-name target. The flag is a
 * plain field, so visitors never see it. Only Target is passed to the visitor, when set, before
 * the base class children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

// Nodo semántico temporal usado para indicar los arrays definidos como lista de valores para jsons de MS SQL SERVER.
internal sealed class OptionStatement3 : Statement
{
    public OptionStatement3(TextRange textRange) : base(textRange)
    {

    }
    internal bool GetIsEnabled()
    {
        return this.isEnabled;
    }

    internal void SetIsEnabled(bool value)
    {
        isEnabled = value;
    }

    /// <summary>
    /// Stays false until SetIsEnabled is called.
    /// </summary>
    private bool isEnabled;
    private FullyQualifiedNameNode target;

    [Child]
    internal FullyQualifiedNameNode Target
    {
        get
        {
            return this.target;
        }
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "SemanticJsonArray";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        if (this.Target != null)
        {

            visitor.Visit(this.Target);

        }

        base.AcceptChildren(ref visitor);
    }
}
