/*
 * Keeps named connection settings, grouped by engine type and then by name, in an encrypted,
 * bzip2-compressed XML file under the application directory. The static constructor loads the file
 * once, and later changes are written back to it in full by the private Save. Load decrypts,
 * decompresses and parses the file. Save writes the same element layout in reverse: XML, then
 * UTF-8 bytes, bzip2 and encryption. The header values that Save writes are the ones Load
 * requires, so a file this class writes passes its own checks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using Meta;
using Util;
using Util.Crypto;
using Util.Helpers;
using Helper = Util.Helper;

internal static class ConnectionStore
{
    /// <summary>
    /// Outer key is the engine type and inner key the connection name; the dictionary has no
    /// locking.
    /// </summary>
    private static readonly Dictionary<EngineType, Dictionary<string, ConnInfo>> Connections;
    private static readonly string FilePath;

    static ConnectionStore()
    {
        Connections = new Dictionary<EngineType, Dictionary<string, ConnInfo>>();
        FilePath = FileHelper.AppDir + StringResources.GetString(-1029263545);
        Load();
    }

    private static byte[] LegacyKey
    {
        get
        {
            return (byte[])ResourceLoader.GetSharedInstance().ReadResource(ResourceLoader.LoadResourceStream(), "", null);
        }
    }

    private static byte[] CurrentKey
    {
        get
        {
            return (byte[])ResourceLoader.GetSharedInstance().ReadResource(ResourceLoader.LoadResourceStream(), "", null);
        }
    }

    public static string[] GetConnectionNames(EngineType type)
    {
        if (!Connections.TryGetValue(type, out Dictionary<string, ConnInfo> connections))
        {
            return Array.Empty<string>();
        }
        // Names are returned sorted, and an unknown engine type gives an empty array rather than
        // null.
        return connections.Keys.Order().ToArray();
    }

    public static ConnInfo GetConnection(EngineType type, string name)
    {
        ConnInfo connection = null;
        if (Connections.TryGetValue(type, out Dictionary<string, ConnInfo> connections))
        {
            connections.TryGetValue(name, out connection);
        }
        // Null signals that either the engine type or the name is absent.
        return connection;
    }

    public static void Save(string name, ConnInfo connection)
    {
        // Removal comes first because AddConnection uses Dictionary.Add, which throws on a name
        // that already exists under the same type. If a connection is replaced, the file is
        // written by the removal and then again at 104.
        RemoveConnection(connection.Type, name);
        AddConnection(name, connection);
        Save();
    }

    private static void AddConnection(string name, ConnInfo connection)
    {
        if (!Connections.TryGetValue(connection.Type, out Dictionary<string, ConnInfo> connections))
        {
            connections = new Dictionary<string, ConnInfo>();
            Connections.Add(connection.Type, connections);
        }
        // Duplicate names under one engine type throw here, during Save and during Load.
        connections.Add(name, connection);
    }

    private static void Load()
    {
        Connections.Clear();
        if (!File.Exists(FilePath))
        {
            return;
        }

        byte[] encrypted = File.ReadAllBytes(FilePath);
        byte[] compressed;
        try
        {
            // Decryption first uses the current key; any exception at all makes Load retry with
            // the legacy key, and a failure there propagates.
            compressed = Encryptor.Decrypt(encrypted, CurrentKey);
        }
        catch
        {
            compressed = Encryptor.Decrypt(encrypted, LegacyKey);
        }

        string xml = Encoding.UTF8.GetString(Helper.Bunzip2(compressed));
        // With a null resolver, the XML parser does not fetch external resources that the document
        // references.
        XmlDocument document = new XmlDocument { XmlResolver = null };
        document.LoadXml(xml);
        string name = null;
        // The first child is the XML declaration that Save writes, so the sibling after it is the
        // root element; without it nothing is loaded.
        if (document.FirstChild?.NextSibling == null)
        {
            return;
        }

        foreach (XmlNode node in document.FirstChild.NextSibling.ChildNodes)
        {
            string nodeName = node.Name;
            if (nodeName == StringResources.GetString(-1029263517))
            {
                if (node.InnerText != StringResources.GetString(-1029263484))
                {
                    // A header element whose text differs from the expected value rejects the
                    // whole file, and connections read up to that point stay in the dictionary.
                    throw new ArgumentException(StringResources.GetString(-1029263442));
                }
            }
            else if (nodeName == StringResources.GetString(-1029261134))
            {
                if (node.InnerText != StringResources.GetString(-1029260501))
                {
                    throw new ArgumentException(StringResources.GetString(-1029263418));
                }
            }
            else if (nodeName == StringResources.GetString(-1029263472))
            {
                foreach (XmlNode entry in node.ChildNodes)
                {
                    if (entry.Name != StringResources.GetString(-1029263850))
                    {
                        continue;
                    }
                    foreach (XmlNode child in entry.ChildNodes)
                    {
                        string childName = child.Name;
                        if (childName == StringResources.GetString(-1029260561))
                        {
                            name = child.InnerText;
                        }
                        else if (childName == StringResources.GetString(-1029251673))
                        {
                            // The name element has to come before its connection element; a
                            // connection element with no pending name aborts the load.
                            if (name == null)
                            {
                                throw new Exception(StringResources.GetString(-1029263861));
                            }
                            // The engine type used as the outer key comes from the ConnInfo that
                            // ReadOldXml returns, because AddConnection reads connection.Type.
                            AddConnection(name, ConnInfo.ReadOldXml(child, null, false, default(EngineType)));
                            // Resetting the pending name makes each name apply to only one
                            // connection.
                            name = null;
                        }
                    }
                }
            }
        }
    }

    private static void Save()
    {
        StringBuilder xml = new StringBuilder();
        using (XmlWriter writer = XmlWriter.Create(xml))
        {
            writer.WriteStartDocument();
            writer.WriteStartElement(StringResources.GetString(-1029263484));
            writer.WriteElementString(StringResources.GetString(-1029263517), StringResources.GetString(-1029263484));
            writer.WriteElementString(StringResources.GetString(-1029261134), StringResources.GetString(-1029260501));
            writer.WriteStartElement(StringResources.GetString(-1029263472));
            // All engine groups are flattened into one list; the type is not written as its own
            // element.
            foreach (KeyValuePair<string, ConnInfo> connection in Connections.Keys.SelectMany(type => Connections[type]))
            {
                writer.WriteStartElement(StringResources.GetString(-1029263850));
                writer.WriteElementString(StringResources.GetString(-1029260561), connection.Key);
                writer.WriteStartElement(StringResources.GetString(-1029251673));
                connection.Value.WriteXml(writer);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteEndDocument();
        }

        // Files are always written with the current key, so a file that needed the legacy key is
        // re-encrypted on its next save.
        byte[] data = Encryptor.Encrypt(Helper.Bzip2(Encoding.UTF8.GetBytes(xml.ToString())), CurrentKey);
        // The directory is created if needed, and the existing file is then overwritten whole.
        Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
        File.WriteAllBytes(FilePath, data);
    }

    public static void RemoveConnection(EngineType type, string name)
    {
        if (Connections.TryGetValue(type, out Dictionary<string, ConnInfo> connections) && connections.ContainsKey(name))
        {
            connections.Remove(name);
            // The file is written only when an entry was actually removed.
            Save();
        }
    }
}
