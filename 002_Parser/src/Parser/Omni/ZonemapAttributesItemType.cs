/*
 * Lists the attribute kinds in a zonemap clause; zero is Invalid, the default value.
 */
namespace Parser.Omni;

public enum ZonemapAttributesItemType
{
    Invalid = 0,
    Cache = 1,
    NoCache = 2,
    Scale = 3,
    Tablespace = 4
}
