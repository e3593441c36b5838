/*
 * Declares byte-array encryption and decryption, plus a default UTF-8 string overload.
 */
using System.Text;

public interface IEncryption
{
    byte[] Encrypt(byte[] plainData);
    byte[] Decrypt(byte[] encryptedData);

    public byte[] Encrypt(string plainText) => Encrypt(Encoding.UTF8.GetBytes(plainText));
}
