/*
 * Says whether a WAITFOR waits for a delay or until a time; zero is Invalid.
 */
namespace Parser.Omni;

public enum WaitForType
{
    Invalid = 0,
    Delay = 1,
    Time = 2
}
