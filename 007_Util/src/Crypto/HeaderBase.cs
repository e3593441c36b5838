/*
 * Base record holding the length and schema version that every header carries; HashHeader passes
 * its Length and Version up through the protected constructor.
 */
namespace Util.Crypto;

public abstract record HeaderBase : IEquatable<HeaderBase>
{
    private readonly ushort _length;
    private readonly ushort _version;

    protected const ushort DEFAULT_LENGTH = 0x0004;

    protected HeaderBase(ushort Length, ushort Version)
    {
        _length = Length;
        _version = Version;
    }

    /// <summary>
    /// Gets the byte length of the entire encapsulated cryptographic data unit.
    /// </summary>
    public ushort Length
    {
        get => _length;
        init => _length = value;
    }

    /// <summary>
    /// Gets the version of the encrypted schema configuration.
    /// </summary>
    public ushort Version
    {
        get => _version;
        init => _version = value;
    }

    /// <summary>
    /// Written by hand because this record declares no positional parameters, so no deconstructor
    /// is generated for it.
    /// </summary>
    public void Deconstruct(out ushort Length, out ushort Version)
    {
        Length = this.Length;
        Version = this.Version;
    }
}
