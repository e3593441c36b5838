/*
 * Kinds of item in a CaseN list: an expression, NoCase or Unknown, with Invalid as zero.
 */
namespace Parser.Db2;

internal enum CaseNItemType
{
    Invalid,
    Expression,
    NoCase,
    Unknown
}
