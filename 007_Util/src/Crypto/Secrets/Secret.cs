/*
 * Pairs a secret's name with its value as the encryptor produced it, the form SecretsManager
 * passes to and receives from the store.
 */
namespace Util.Crypto.Secrets;

public record Secret
{
    private readonly string _secretKey;
    private readonly byte[] _encryptedSecretValue;

    public Secret(string Key, byte[] 
        Value)
    {
        _secretKey = Key;
        _encryptedSecretValue = Value;
    }

    public string Key
    {
        get => _secretKey;
        init => _secretKey = value;
    }

    public byte[] Value
    {
        get => _encryptedSecretValue;
        init => _encryptedSecretValue = value;
    }

    public void Deconstruct(out string Key, out byte[] Value)
    {
        Key = this.Key;
        Value = this.Value;
    }
}
