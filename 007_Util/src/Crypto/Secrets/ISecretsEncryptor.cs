/*
 * What SecretsManager encrypts secrets with on the running platform: the byte encryption of
 * IEncryption, with its UTF-8 string overload.
 */
namespace Util.Crypto.Secrets;

public interface ISecretsEncryptor : IEncryption
{
}
