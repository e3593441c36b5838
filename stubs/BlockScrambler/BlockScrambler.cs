// Stand-in for BlockScrambler, the published Paradox scrambling routine (password checksum and
// decoding of encrypted table and memo blocks), which is not reproduced here. It holds only the
// members that 006_MetaAdapter's Dbs/Paradox/NativeParadox files call, and each of them refuses:
// an encrypted (password-protected) Paradox table can't be read, and reading one throws
// NotSupportedException. Unencrypted tables never reach this class.
using System;

public static class BlockScrambler
{
    private const string Refusal =
        "Encrypted Paradox tables are not supported: the block scrambling routine is a stand-in here and decodes nothing.";

    public static void PermuteAndMaskBlock(byte[] source, byte[] target, byte a, byte b, byte c, byte d) =>
        throw new NotSupportedException(Refusal);

    public static void ApplyChainedXor(byte[] source, byte[] target, int length) =>
        throw new NotSupportedException(Refusal);

    public static uint ComputeChecksum(long seed, byte[] buffer) => throw new NotSupportedException(Refusal);

    public static byte[] TransformBuffer(byte[] buffer, uint key, long length) => throw new NotSupportedException(Refusal);
}
