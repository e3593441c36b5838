/*
 * New generation mode set by an alter-column, which is always or by default.
 */
namespace Parser.Db2;

internal enum GenerationAlterationType
{
    Invalid,
    GeneratedAlways,
    GeneratedByDefault
}
