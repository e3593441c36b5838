/*
 * Gives the STANDALONE setting of an XML root: yes, no or no value; zero is Invalid.
 */
namespace Parser.Omni;

public enum XmlRootStandaloneType
{
    Invalid = 0,
    No = 1,
    NoValue = 2,
    Yes = 3
}
