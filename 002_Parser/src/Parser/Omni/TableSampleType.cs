/*
 * Says whether a table sample size counts a percentage or a number of rows; zero is Invalid.
 */
namespace Parser.Omni;

public enum TableSampleType
{
    Invalid = 0,
    Percent = 1,
    Rows = 2
}
