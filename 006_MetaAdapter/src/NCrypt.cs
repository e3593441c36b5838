/// <summary>
/// Declares ncrypt.dll entry points and wraps the provider and key handles they return in
/// SafeHandle types, so NCryptFreeObject frees them on dispose or finalization. A caller opens a
/// provider, passes that provider handle to NCryptImportKey to get a key handle, then encrypts with
/// that key through NCryptEncrypt. Each call returns a status word, which callers pass to
/// ThrowIfError.
/// </summary>
internal static class NCrypt
{
    [System.Runtime.InteropServices.DllImport("ncrypt.dll", EntryPoint = "NCryptFreeObject")]
    public static extern uint NCryptFreeObject
    (
        nint handle
    );

    /// <summary>
    /// Input and output are plain byte arrays with explicit sizes. result receives the byte count
    /// the call reports, and paddingInfo and flags go through unchanged.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("ncrypt.dll", EntryPoint = "NCryptEncrypt")]
    public static extern uint NCryptEncrypt
    (
        NCrypt.SafeKeyHandle key,
        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray)] byte[] input,
        int inputSize,
        nint paddingInfo,
        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray)] byte[] output,
        int outputSize,
        out int result,
        int flags
    );

    /// <summary>
    /// The out parameter lets the marshaller fill a SafeKeyHandle, so the key is freed by the
    /// finalizer even if it is never disposed.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("ncrypt.dll", EntryPoint = "NCryptImportKey", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
    public static extern uint NCryptImportKey
    (
        NCrypt.SafeProviderHandle provider,
        System.IntPtr importKey,
        string blobType,
        System.IntPtr parameterList,
        out NCrypt.SafeKeyHandle key,
        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray)] byte[] data,
        int dataSize,
        uint flags
    );

    [System.Runtime.InteropServices.DllImport("ncrypt.dll", EntryPoint = "NCryptOpenStorageProvider", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
    public static extern uint NCryptOpenStorageProvider
    (
        out NCrypt.SafeProviderHandle provider,
        string providerName,
        uint flags
    );

    /// <summary>
    /// Zero returns normally. Any other status throws, with the code as decimal text; for example,
    /// status 5 gives the message "5".
    /// </summary>
    public static void ThrowIfError(uint status)
    {
        if (status != 0)
        {
            uint code = status;
            throw new System.InvalidOperationException(code.ToString());
        }
    }

    [System.Security.SecurityCritical]
    public sealed class SafeKeyHandle : Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid
    {
        public SafeKeyHandle() : base(true) { }

        /// <summary>
        /// Only zero counts as invalid, replacing the base class rule, so a value of -1 would still
        /// be passed to NCryptFreeObject.
        /// </summary>
        public override bool IsInvalid => handle == System.IntPtr.Zero;

        protected override bool ReleaseHandle()
        {
            // Release counts as successful only when NCryptFreeObject returns zero.
            return NCrypt.NCryptFreeObject(handle) == 0;
        }
    }

    [System.Security.SecurityCritical]
    public sealed class SafeProviderHandle : Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid
    {
        public SafeProviderHandle() : base(true) { }

        public override bool IsInvalid => handle == System.IntPtr.Zero;

        protected override bool ReleaseHandle()
        {
            return NCrypt.NCryptFreeObject(handle) == 0;
        }
    }

    /// <summary>
    /// With the default sequential layout, the fields keep their declaration order in memory.
    /// </summary>
    public struct CryptBufferInfo
    {
        public uint Version;

        public int BufferSize;

        public int BufferType;

        public int Reserved;

        public int Flags;

        public int Offset;
    }
}
