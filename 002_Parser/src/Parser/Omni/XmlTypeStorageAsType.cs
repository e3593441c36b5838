/*
 * Gives the storage format for XML type data, binary XML or CLOB; zero is Invalid.
 */
namespace Parser.Omni;

public enum XmlTypeStorageAsType
{
    Invalid = 0,
    BinaryXml = 1,
    Clob = 2
}
