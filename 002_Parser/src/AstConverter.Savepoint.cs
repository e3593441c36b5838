/*
 * Converts savepoint statements both ways through SingleChildStatement5, whose Child holds the
 * savepoint name; a null input gives an empty statement array going to TSQL and null coming back.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    internal SingleChildStatement5[] ConvertSavepointToBase(Savepoint? a)
    {
        if (a is null)
            return [];

        var ret = new SingleChildStatement5(a.TextRange)
        {
            Child = ToTsqlIdentifier(a.Name),
        };

        return [ret];
    }

    internal Savepoint? ConvertSavepointFromBase(SingleChildStatement5? a)
    {
        if (a is null)
            return null;

        var ret = new Savepoint(a.TextRange)
        {
            Name = ToOmniIdentifier(a.Child),
        };

        return ret;
    }
}
