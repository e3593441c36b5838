/*
 * Translates RAISERROR statements between the Omni tree and the T-SQL tree in both directions, one
 * method per direction, with two enum maps for the WITH options shared between them. Each field of
 * one node is copied into a fixed property of the other, so both converters must keep the same
 * pairing for a round trip to give back the original statement.
 */
using Parser.Omni;
using Util.Extensions;
using RaisError = Parser.Omni.Ast.RaisError;
using TSQLRaisErrorOption = Parser.TSQL.Base.RaisErrorOption;

internal partial class AstConverter
{
    /// <summary>
    /// Any TSQL option value outside the four listed members throws ArgumentOutOfRangeException
    /// instead of being dropped.
    /// </summary>
    private RaisErrorOption MapRaisErrorOptionToOmni(TSQLRaisErrorOption a) =>
        a switch
        {
            TSQLRaisErrorOption.Invalid  => RaisErrorOption.Invalid,
            TSQLRaisErrorOption.Log      => RaisErrorOption.Log,
            TSQLRaisErrorOption.NoWait   => RaisErrorOption.NoWait,
            TSQLRaisErrorOption.SetError => RaisErrorOption.SetError,
            _                            => throw new ArgumentOutOfRangeException(nameof(a), a, null),
        };

    /// <summary>
    /// Mirror of the map above; both maps must list the same four members, or a round trip throws
    /// on the missing one.
    /// </summary>
    private TSQLRaisErrorOption MapRaisErrorOptionToBase(RaisErrorOption a) =>
        a switch
        {
            RaisErrorOption.Invalid  => TSQLRaisErrorOption.Invalid,
            RaisErrorOption.Log      => TSQLRaisErrorOption.Log,
            RaisErrorOption.NoWait   => TSQLRaisErrorOption.NoWait,
            RaisErrorOption.SetError => TSQLRaisErrorOption.SetError,
            _                        => throw new ArgumentOutOfRangeException(nameof(a), a, null),
        };

    /// <summary>
    /// Context for translating Omni <see cref="RaisError"/> to TSQL <see cref="RaiseErrorStatement"/>
    /// </summary>
    internal RaiseErrorStatement[] ConvertRaisErrorToBase(RaisError a)
    {
        // The pairing is fixed: Omni Severity goes to State, SeverityVar to Code, State to
        // Argument, StateVar to Detail and OldStyleId to Severity, and ConvertRaisErrorFromBase
        // reads them back by the same pairs.
        var ret = new RaiseErrorStatement(a.TextRange)
        {
            Message = TranslateExpression(a.Message),
            State = TranslateExpression(a.Severity),
            Code = ToTsqlIdentifier(a.SeverityVar),
            Argument = TranslateExpression(a.State),
            Detail = ToTsqlIdentifier(a.StateVar),
            Severity = ToTsqlIntegerLiteral(a.OldStyleId),
        };
        // The OldStyle boolean is kept as the node's flag and is read back with
        // GetFlag().ToBoolean().
        ret.SetFlag(a.OldStyle);

        // Arguments and options keep their source order.
        ret.Arguments.AddRange(a.Arguments.Select(TranslateExpression));
        ret.RaiseOptions.AddRange(a.Options.Select(MapRaisErrorOptionToBase));

        return [ret];
    }

    /// <summary>
    /// Context for translating TSQL <see cref="RaiseErrorStatement"/> to Omni <see cref="RaisError"/>
    /// </summary>
    internal RaisError ConvertRaisErrorFromBase(RaiseErrorStatement a)
    {
        // The null-forgiving operators assume that Message, State and Argument are set on the TSQL
        // node, while Options stays null when RaiseOptions is null.
        var ret = new RaisError(a.TextRange)
        {
            Message = ToOmniExpression(a.Message)!,
            Severity = ToOmniExpression(a.State)!,
            SeverityVar = ToOmniIdentifier(a.Code),
            State = ToOmniExpression(a.Argument)!,
            StateVar = ToOmniIdentifier(a.Detail),
            OldStyleId = ToOmniIntegerLiteral(a.Severity),
            Options = a.RaiseOptions?.Select(MapRaisErrorOptionToOmni).ToArray(),
            OldStyle = a.GetFlag().ToBoolean(),
            Arguments = a.Arguments.Select(ToOmniExpression).ToArray(),
        };

        return ret;
    }
}
