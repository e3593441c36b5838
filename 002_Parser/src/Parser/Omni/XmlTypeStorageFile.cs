/*
 * Gives the file option for XML type storage; None is a real value, not the zero default.
 */
namespace Parser.Omni;

public enum XmlTypeStorageFile
{
    Invalid = 0,
    Basic = 1,
    None = 2,
    Secure = 3
}
