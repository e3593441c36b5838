/*
 * Converts RECONFIGURE both ways; its only content, WithOverride, is kept as the enabled state of
 * FlaggedStatement4.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    internal FlaggedStatement4[] ConvertReconfigureToBase(Reconfigure a)
    {
        var ret = new FlaggedStatement4(a.TextRange);
        ret.SetEnabled(a.WithOverride);

        return [ret];
    }

    internal Parser.Omni.Ast.Reconfigure ConvertReconfigureFromBase(FlaggedStatement4 a)
    {
        var ret = new Reconfigure(a.TextRange)
        {
            WithOverride = a.GetEnabled(),
        };

        return ret;
    }
}
