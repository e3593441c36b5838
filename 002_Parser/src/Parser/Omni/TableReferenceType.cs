/*
 * Lists the forms a table reference can take, from plain names to derived, joined, function and
 * XML sources; zero is Invalid.
 */
namespace Parser.Omni;

public enum TableReferenceType
{
    Invalid = 0,
    TableNameAlias = 1,
    DerivedTable = 2,
    Parenthesized = 3,
    JoinedTable = 4,
    Variable = 5,
    Function = 6,
    OpenXml = 7,
    Pivot = 8,
    Unpivot = 9,
    FullTextSearch = 10,
    JsonTable = 11,
    TableCollection = 12,
    XmlTable = 13
}
