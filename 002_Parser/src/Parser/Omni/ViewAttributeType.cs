/*
 * Lists the attributes a view definition can carry; zero is Invalid.
 */
namespace Parser.Omni;

public enum ViewAttributeType
{
    Invalid = 0,
    SchemaBinding = 1,
    Encryption = 2,
    ViewMetadata = 3
}
