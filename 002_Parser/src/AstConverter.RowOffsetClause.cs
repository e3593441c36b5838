/*
 * Converts a TSQL ROWS or RANGE window frame clause into an Omni WindowFrame. A BETWEEN extent
 * gives both a frame start and a frame end, while a single-bound extent gives only a start, with a
 * null FrameEnd. Offset expressions are converted only for bounds that take one. Any bound, extent
 * or frame kind not listed throws ArgumentOutOfRangeException instead of producing a partial
 * frame.
 */
using Parser.Omni;
using Parser.Omni.Ast;
using Parser.TSQL.Base;

internal partial class AstConverter
{
    internal WindowFrame? ConvertWindowFrameFromBase(RowRangeClause? a)
    {
        // A null clause means the window has no frame, so null is returned.
        if (a is null)
            return null;

        var extent = a.BoundValue;
        FrameStart startRet;
        FrameEnd? end = null;

        switch (extent.GetExtentType())
        {
            case WindowFrameExtentType.Between:
            {
                var betweenExtent = extent.End;

                // A BETWEEN start may be UNBOUNDED PRECEDING, n PRECEDING or CURRENT ROW; a
                // following start is not accepted here and throws.
                var start = betweenExtent.First.GetBoundType() switch
                {
                    WindowFrameBoundType.UnboundedPreceding => FrameStartType.UnboundedPreceding,
                    WindowFrameBoundType.ValuePreceding     => FrameStartType.OffsetPreceding,
                    WindowFrameBoundType.CurrentRow         => FrameStartType.CurrentRow,
                    _ => throw new ArgumentOutOfRangeException(nameof(betweenExtent.First.GetBoundType), betweenExtent.First.GetBoundType(), null),
                };

                // OffsetStart is set only for OffsetPreceding, so UNBOUNDED PRECEDING and CURRENT
                // ROW carry a null offset.
                startRet = new FrameStart(extent.TextRange)
                {
                    OffsetStart = start == FrameStartType.OffsetPreceding
                        ? ToOmniExpression(betweenExtent.First.Offset)
                        : null,
                    Type = start,
                };

                // The end may precede or follow by a value, so both offset kinds get an
                // OffsetStop; for example, BETWEEN 2 PRECEDING AND 1 FOLLOWING gives
                // OffsetFollowing with offset 1.
                var stop = betweenExtent.Second.GetBoundType() switch
                {
                    WindowFrameBoundType.UnboundedFollowing => FrameEndType.UnboundedFollowing,
                    WindowFrameBoundType.ValuePreceding     => FrameEndType.OffsetPreceding,
                    WindowFrameBoundType.ValueFollowing     => FrameEndType.OffsetFollowing,
                    WindowFrameBoundType.CurrentRow         => FrameEndType.CurrentRow,
                    _ => throw new ArgumentOutOfRangeException(nameof(betweenExtent.Second.GetBoundType), betweenExtent.Second.GetBoundType(), null),
                };

                end = new FrameEnd(extent.TextRange)
                {
                    OffsetStop = stop is FrameEndType.OffsetPreceding or FrameEndType.OffsetFollowing
                        ? ToOmniExpression(betweenExtent.Second.Offset)
                        : null,
                    Type = stop,
                };
                break;
            }
            // A single bound such as ROWS 3 PRECEDING sets only the start, and end stays null.
            case WindowFrameExtentType.Preceding:
            {
                var start = extent.Start.GetWindowFrameType() switch
                {
                    WindowFramePrecedingType.Unbounded  => FrameStartType.UnboundedPreceding,
                    WindowFramePrecedingType.Value      => FrameStartType.OffsetPreceding,
                    WindowFramePrecedingType.CurrentRow => FrameStartType.CurrentRow,
                    _ => throw new ArgumentOutOfRangeException(nameof(extent.Start.GetWindowFrameType), extent.Start.GetWindowFrameType(), null),
                };

                startRet = new FrameStart(extent.TextRange)
                {
                    OffsetStart = start == FrameStartType.OffsetPreceding
                        ? ToOmniExpression(extent.Start.Bound)
                        : null,
                    Type = start,
                };
                break;
            }
            default:
                throw new ArgumentOutOfRangeException();
        }

        var ret = new WindowFrame(a.TextRange)
        {
            FrameStart = startRet,
            FrameEnd = end,
        };

        // The frame kind is set after construction from GetRangeType, and only Range and Rows are
        // mapped.
        ret.Type = a.GetRangeType() switch
        {
            RowRangeClauseType.Range => WindowFrameType.Range,
            RowRangeClauseType.Rows  => WindowFrameType.Rows,
            _ => throw new ArgumentOutOfRangeException(nameof(a.GetRangeType), a.GetRangeType(), null),
        };

        return ret;
    }
}
