/*
 * Says whether an XML table column is an ordinality column or a standard one; zero is Invalid.
 */
namespace Parser.Omni;

public enum XmlTableColumnType
{
    Invalid = 0,
    ForOrdinality = 1,
    Standard = 2
}
