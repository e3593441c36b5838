/*
 * Base of a saved replication project: the file container that ReplicationProject.SaveEncrypted
 * writes and ReplicationProject3.OpenProjectAsync reads back. ToBytes puts a one-byte data version
 * before the serialized project, and SaveEncrypted encrypts that with the project key. FromFile
 * reverses both and returns the project text; a file that was not written encrypted (a plain XML or
 * JSON project) is returned as the text it holds. A project keeps no model JSON unless a subclass
 * stores one.
 */
using System.IO;
using System.Text;
using Util;

public enum DataVersion : byte
{
    V1 = 1,
}

public abstract class ProjectFile
{
    public static byte[] ToBytes(byte[] payload, DataVersion version) => [(byte)version, .. payload];

    public static async Task<string> FromFile(string path, byte[] key)
    {
        byte[] bytes = await File.ReadAllBytesAsync(path);
        byte[] plain;
        try
        {
            plain = Util.Crypto.Encryptor.Decrypt(bytes, key);
        }
        catch (Exception)
        {
            // Not an encrypted project: the file holds the project text itself.
            return Encoding.UTF8.GetString(bytes);
        }

        if (plain.Length == 0 || plain[0] != (byte)DataVersion.V1)
            throw new NotSupportedException($"Unknown project data version in '{path}'.");

        return Encoding.UTF8.GetString(plain, 1, plain.Length - 1);
    }

    protected virtual Task<string> GetModelJsonAsync() => Task.FromResult<string>(null);

    protected virtual Task<ResultTuple> SaveModelJsonAsync(string json) => ResultTuple.SuccessTask;
}
