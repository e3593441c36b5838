/*
 * Declares Windows CNG key-storage calls from ncrypt.dll that open a storage provider, import a
 * key blob into it, encrypt with the resulting key and free native objects. The expected order is
 * OpenStorageProvider, then ImportKey with that provider, then Encrypt with the key handle. Each
 * call returns a status where zero means success, and ThrowIfFailed turns any other status into an
 * InvalidOperationException carrying the number. The two SafeHandle types release provider and key
 * handles through FreeObject when they are disposed or finalized.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

static class NCryptNative
{
    [DllImport("ncrypt.dll", EntryPoint = "NCryptFreeObject")]
    public static extern uint FreeObject(IntPtr handle);

    /// <summary>
    /// Given a null output buffer, the call reports the required size in result, so a first call
    /// can size the buffer for a second one.
    /// </summary>
    [DllImport("ncrypt.dll", EntryPoint = "NCryptEncrypt")]
    public static extern uint Encrypt(NCryptNative.SafeKeyHandle key,
        [MarshalAs(UnmanagedType.LPArray)] byte[] input, int inputSize, IntPtr paddingInfo, [MarshalAs(UnmanagedType.LPArray)] byte[] output,
        int outputSize, out int result, int flags);

    [DllImport("ncrypt.dll", EntryPoint = "NCryptImportKey", CharSet = CharSet.Unicode)]
    public static extern uint ImportKey(NCryptNative.SafeProviderHandle provider,
        IntPtr importKey, [MarshalAs(UnmanagedType.LPWStr)] string blobType, IntPtr parameterList, out NCryptNative.SafeKeyHandle key,
        [MarshalAs(UnmanagedType.LPArray)] byte[] data, int dataSize, uint flags);

    [DllImport("ncrypt.dll", EntryPoint = "NCryptOpenStorageProvider", CharSet = CharSet.Unicode)]
    public static extern uint OpenStorageProvider(out NCryptNative.SafeProviderHandle provider,
        [MarshalAs(UnmanagedType.LPWStr)] string providerName, uint flags);

    public static void ThrowIfFailed(uint status)
    {
        if (status != 0)
            throw new InvalidOperationException($"{status}");
    }

    /// <summary>
    /// Sequential layout keeps the fields in declared order so the struct can be passed to native
    /// code field for field.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct KeyInfo
    {
        public uint Version;

        public int Size;

        public int Flags;

        public int Type;

        public int Length;

        public int Mode;
    }

    [SecurityCritical]
    public sealed class SafeProviderHandle : Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid
    {
        public SafeProviderHandle() : base(true)
        {
        }

        /// <summary>
        /// Only a zero handle counts as invalid, so ReleaseHandle runs for any nonzero value the
        /// native call returned.
        /// </summary>
        public override bool IsInvalid => this.handle == IntPtr.Zero;

        protected override bool ReleaseHandle()
        {
            return NCryptNative.FreeObject(handle) == 0;
        }
    }

    [SecurityCritical]
    public sealed class SafeKeyHandle : Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid
    {
        public SafeKeyHandle() : base(true)
        {
        }

        public override bool IsInvalid => this.handle == IntPtr.Zero;

        protected override bool ReleaseHandle()
        {
            return NCryptNative.FreeObject(handle) == 0;
        }
    }
}
