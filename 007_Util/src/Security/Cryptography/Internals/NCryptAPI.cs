/*
 * Declares Windows CNG bindings in ncrypt.dll for opening a key storage provider, importing a key
 * blob into it and encrypting a buffer with the resulting key. The provider handle must be opened
 * first and passed to import, whose key handle then feeds encryption. Both handle types free
 * themselves through NCryptFreeObject, and ThrowIfFailed converts returned status codes into
 * exceptions.
 */
using System.Security;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;

namespace Util.Security.Cryptography.Internals;

internal static class NCryptAPI
{
    [DllImport("ncrypt.dll", CharSet = CharSet.Unicode)]
    public static extern uint NCryptOpenStorageProvider(out SafeKeyStorageProviderHandle phProvider, string? pszProviderName, uint dwFlags);

    [DllImport("ncrypt.dll", CharSet = CharSet.Unicode)]
    public static extern uint NCryptImportKey(
        SafeKeyStorageProviderHandle hProvider,
        IntPtr hImportKey,
        string pszBlobType,
        IntPtr pParameterList,
        out SafeNCryptKeyHandle phKey,
        [MarshalAs(UnmanagedType.LPArray)] byte[] pbData,
        int cbData,
        uint dwFlags);

    /// <summary>
    /// cbInput and cbOutput give the buffer sizes; pcbResult receives the number of bytes the call
    /// reports.
    /// </summary>
    [DllImport("ncrypt.dll")]
    public static extern uint NCryptEncrypt(
        SafeNCryptKeyHandle hKey,
        [MarshalAs(UnmanagedType.LPArray)] byte[] pbInput,
        int cbInput,
        IntPtr pPaddingInfo,
        [MarshalAs(UnmanagedType.LPArray)] byte[] pbOutput,
        int cbOutput,
        out int pcbResult,
        int dwFlags);

    [DllImport("ncrypt.dll")]
    public static extern uint NCryptFreeObject(IntPtr hObject);

    /// <summary>
    /// Zero is success; any other status throws, with the status's decimal text as the message.
    /// </summary>
    public static void ThrowIfFailed(uint result) { if (result != 0) throw new InvalidOperationException(result.ToString()); }

    /* Nested structures and classes */
    [StructLayout(LayoutKind.Sequential)]
    public struct BCRYPT_PKCS1_PADDING_INFO
    {
        public uint pszAlgId;
        public int cbSalt;
        public int cbLabel;
        public int cbHashValue;
        public int dwFlags;
        public int dwReserved;
    }

    [SecurityCritical]
    public sealed class SafeNCryptKeyHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        public SafeNCryptKeyHandle() : base(true) { }

        /// <summary>
        /// Only zero counts as invalid here, so a handle of -1 is treated as valid.
        /// </summary>
        public override bool IsInvalid => handle == IntPtr.Zero;

        /// <summary>
        /// Release reports success only when NCryptFreeObject returns status zero.
        /// </summary>
        protected override bool ReleaseHandle() => NCryptFreeObject(handle) == 0;
    }

    [SecurityCritical]
    public sealed class SafeKeyStorageProviderHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        public SafeKeyStorageProviderHandle() : base(true) { }

        public override bool IsInvalid => handle == IntPtr.Zero;

        protected override bool ReleaseHandle() => NCryptFreeObject(handle) == 0;
    }
}
