/*
 * Lists the argument forms of a translate function call; zero is Invalid.
 */
namespace Parser.Omni;

public enum TranslateFunctionType
{
    Invalid = 0,
    FromTo = 1,
    UsingCharCs = 2,
    UsingNCharCs = 3
}
