/*
 * Converts one row of a VALUES list both ways, keeping the value expressions in order in the
 * Entries list of OwnedEntriesNode or the ValueExpressions array of ValuesItem.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    internal OwnedEntriesNode ConvertValuesItemToBase(ValuesItem a)
    {
        var ret = new OwnedEntriesNode(a.TextRange);

        ret.Entries.AddRange(a.ValueExpressions.Select(TranslateExpression));

        return ret;
    }

    internal ValuesItem ConvertValuesItemFromBase(OwnedEntriesNode a)
    {
        return new ValuesItem(a.TextRange)
        {
            ValueExpressions = a.Entries.Select(ToOmniExpression).ToArray(),
        };
    }
}
