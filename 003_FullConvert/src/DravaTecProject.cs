/*
 * Base of 003's saved project (ReplicationProject3): the file container around it. ToBytes puts a
 * one-byte data version before the serialized project, which Save then encrypts with the project
 * key; FromFile reverses both and returns the project text, and returns the text of a file that was
 * not written encrypted (a plain XML or JSON project) as it stands. The database models are kept
 * apart (ReadModelJsonAsync, WriteModelJsonAsync): a project keeps none unless a subclass stores them.
 */
#nullable disable

using System;
using System.IO;
using System.Text;
using System.Threading.Tasks;

using Util;

public abstract class DravaTecProject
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
        {
            throw new NotSupportedException($"Unknown project data version in '{path}'.");
        }

        return Encoding.UTF8.GetString(plain, 1, plain.Length - 1);
    }

    protected virtual Task<string> ReadModelJsonAsync() => Task.FromResult<string>(null);

    protected virtual Task<ResultTuple> WriteModelJsonAsync(string data) => ResultTuple.SuccessTask;
}
