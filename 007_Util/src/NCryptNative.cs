/*
 * Declares the ncrypt.dll calls that open a key storage provider, import a key from a byte blob,
 * encrypt with it and free CNG objects, plus safe handle wrappers for the provider and key. A
 * caller opens a provider, passes that handle to NCryptImportKey to get a key handle, then
 * encrypts with the key. Each returned status should go through ThrowIfFailed.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;

internal static class NCryptNative {
    [DllImport("ncrypt.dll", CharSet = CharSet.Unicode)]
    public static extern uint NCryptOpenStorageProvider(out ProviderHandle provider, string providerName, uint flags);
    [DllImport("ncrypt.dll", CharSet = CharSet.Unicode)]
    public static extern uint NCryptImportKey(ProviderHandle provider, IntPtr importKey, string blobType, IntPtr parameterList, out KeyHandle key, [MarshalAs(UnmanagedType.LPArray)] byte[] data, int dataSize, uint flags);
    [DllImport("ncrypt.dll")]
    public static extern uint NCryptFreeObject(IntPtr handle);
    [DllImport("ncrypt.dll")]
    public static extern uint NCryptEncrypt(KeyHandle key, [MarshalAs(UnmanagedType.LPArray)] byte[] input, int inputSize, IntPtr paddingInfo, [MarshalAs(UnmanagedType.LPArray)] byte[] output, int outputSize, out int resultSize, int flags);

    // Safe handles (Microsoft.Win32.SafeHandles)
    [System.Security.SecurityCritical]
    public sealed class ProviderHandle : SafeHandleZeroOrMinusOneIsInvalid {
        /// <summary>
        /// Passing true makes the wrapper own the native object, so disposal or finalization calls
        /// ReleaseHandle.
        /// </summary>
        public ProviderHandle() : base(true) { }

        /// <summary>
        /// Only zero counts as invalid here; unlike the base class, a handle value of -1 is treated
        /// as valid.
        /// </summary>
        public override bool IsInvalid {
            get {
                return base.handle == IntPtr.Zero;
            }
        }

        /// <summary>
        /// Release reports success only when NCryptFreeObject returns status 0.
        /// </summary>
        protected override bool ReleaseHandle() {
            return NCryptFreeObject(base.handle) == 0u;
        }
    }

    [System.Security.SecurityCritical]
    public sealed class KeyHandle : SafeHandleZeroOrMinusOneIsInvalid {
        public KeyHandle() : base(true) { }

        public override bool IsInvalid {
            get {
                return base.handle == IntPtr.Zero;
            }
        }

        protected override bool ReleaseHandle() {
            return NCryptFreeObject(base.handle) == 0u;
        }
    }

    /// <summary>
    /// Structs default to sequential layout, so these six 4-byte fields stay in declared order, 24
    /// bytes in all.
    /// </summary>
    public struct RsaKeyBlob {
        public uint Magic;
        public int BitLength;
        public int PublicExponentSize;
        public int ModulusSize;
        public int Prime1Size;
        public int Prime2Size;
    }

    /// <summary>
    /// Status 0 passes; any other value is thrown with its decimal text as the message, so status 5
    /// gives the message "5".
    /// </summary>
    public static void ThrowIfFailed(uint status) {
        if (status != 0) {
            throw new InvalidOperationException(status.ToString());
        }
    }
}
