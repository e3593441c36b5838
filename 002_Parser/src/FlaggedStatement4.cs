/*
 * A statement node with no children that carries only one boolean, read through GetEnabled and
 * written through SetEnabled, plus its node name.
 */
using Parser.TSQL.Base.Ast;
using Parser.Base;

internal sealed class FlaggedStatement4(TextRange range) : Statement(range)
{
    private bool enabled;

    internal bool GetEnabled()
    {
        return enabled;
    }

    internal void SetEnabled(bool value)
    {
        enabled = value;
    }
    
    public override string NodeName => StringResolver.GetString(-322541655);
}
