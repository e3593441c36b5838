/*
 * Describes the header at the front of each AES-GCM envelope: total length, version, nonce and tag
 * sizes, cipher text offset, and optional nonce, tag and hash section. A static constructor fixes
 * the sizes and builds an Empty header that holds only those sizes.
 */
using System.Security.Cryptography;

using Util.Crypto.Hashing;

namespace Util.Crypto;

/// <summary>
/// The prepended first section to each secure envelope (resulting from <see cref="SecureEnvelope.Envelop(byte[], string?, HashAlgorithmType)"/>).
/// </summary>
/// <param name="Length">The total header length in bytes.</param>
/// <param name="Version">The header structure version.</param>
/// <param name="NonceLength">The length of the used <see cref="System.Security.Cryptography.AesGcm"/> nonce.</param>
/// <param name="TagLength">The length of the used <see cref="System.Security.Cryptography.AesGcm"/> authentication tag.</param>
/// <param name="CipherTextOffset">The offset AFTER the <paramref name="NonceLength"/> and <paramref name="TagLength"/> in bytes from the beginning of the <see cref="EnvelopedCipherData"/>.</param>
/// <param name="Nonce">The allocated number-used-once in-memory object.</param>
/// <param name="Tag">The authentication tag.</param>
/// <param name="HashHeader">A record of the used <see cref="HashAlgorithmType"/> and the length of the contained hash.</param>
internal sealed partial record Header(ushort Length, ushort Version, ushort NonceLength, ushort TagLength, ushort CipherTextOffset,
                                      byte[]? Nonce = null, byte[]? Tag = null, HashHeader? HashHeader = null) : HeaderBase(Length, Version)
{
    static Header()
    {
        // These take the largest sizes AesGcm allows, 12 bytes for the nonce and 16 for the tag,
        // and must be set before HeaderLength uses them.
        NonceSize = (ushort)AesGcm.NonceByteSizes.MaxSize;
        TagSize = (ushort)AesGcm.TagByteSizes.MaxSize;
        // With those sizes this gives 8 + 12 + 16 + 28 = 64 bytes.
        HeaderLength = (ushort)(8 + NonceSize + TagSize + 28);
        // Empty is built last, from the sizes above, with version 1 and offset 28.
        Empty =
            new Header(HeaderLength, (ushort)1, NonceSize, TagSize, (ushort)28);
    }
}
