/*
 * The obfuscator's hidden-resource accessor: the program reads the key bytes of
 * its project files (ReplicationProject) and of its connection store (ConnectionStore) through it, and those
 * bytes are hidden from the reader. Nothing is decoded and no real key is made up: each read gives a
 * placeholder made from its name argument alone, the UTF-8 bytes of "#" and the name, the same on every call.
 * Only the members the callers use.
 */
using System.IO;
using System.Text;

public sealed class ResourceLoader
{
    private static readonly ResourceLoader SharedInstance = new ResourceLoader();

    public static ResourceLoader GetSharedInstance() => SharedInstance;

    public static Stream LoadResourceStream() => Stream.Null;

    public object ReadResource(Stream stream, string name, object state) => Encoding.UTF8.GetBytes("#" + name);

    public object okn(Stream stream, string name, object state) => Encoding.UTF8.GetBytes("#" + name);
}
