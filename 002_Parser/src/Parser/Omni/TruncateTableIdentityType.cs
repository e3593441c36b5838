/*
 * Says whether a truncate restarts or continues identity values; zero is Invalid.
 */
namespace Parser.Omni;

public enum TruncateTableIdentityType
{
    Invalid = 0,
    Restart = 1,
    Continue = 2
}
