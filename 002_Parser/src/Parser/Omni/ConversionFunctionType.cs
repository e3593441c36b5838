/*
 * Lists conversion function names, from ToBinaryDouble (1) to ToYMinInterval (8); Invalid is 0.
 */
namespace Parser.Omni
{
    public enum ConversionFunctionType
    {
        Invalid,
        ToBinaryDouble,
        ToBinaryFloat,
        ToDate,
        ToDsInterval,
        ToNumber,
        ToTimestamp,
        ToTimestampTz,
        ToYMinInterval
    }
}
