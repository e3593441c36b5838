/*
 * Marks a settings object that is written as one XML element of a larger document
 * (ObjectExtensions.WriteElement / ToElement serialize it with XmlSerializer).
 */
namespace Util.Interfaces;

public interface ISerializableFragment
{
}
