/*
 * Lists the ways XML type storage can be laid out; zero is Invalid.
 */
namespace Parser.Omni;

public enum XmlTypeStorageType
{
    Invalid = 0,
    AllVarraysAsLobs = 1,
    AllVarraysAsTables = 2,
    AsLob = 3,
    AsObjectRelational = 4
}
