/*
 * Says whether an XML value is content or a document; zero is Invalid.
 */
namespace Parser.Omni;

public enum XmlValueType
{
    Invalid = 0,
    Content = 1,
    Document = 2
}
