/*
 * Declares P/Invoke bindings into ncrypt.dll to open a key storage provider, import a key blob and
 * encrypt with the resulting key, plus SafeHandle types that free those handles through
 * NCryptFreeObject. A provider handle from NCryptOpenStorageProvider goes into NCryptImportKey,
 * whose key handle then goes into NCryptEncrypt; each call's status can be passed to ThrowOnError.
 */
using System;

internal static class KspProvider {
	/// <summary>
	/// Unicode marshals the provider name as UTF-16, which the NCrypt string parameters take.
	/// </summary>
	[System.Runtime.InteropServices.DllImport("ncrypt.dll", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
	public static extern uint NCryptOpenStorageProvider(out NCRYPT_PROV_HANDLE phProvider, string pszProviderName, uint dwFlags);

	[System.Runtime.InteropServices.DllImport("ncrypt.dll", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
	public static extern uint NCryptImportKey(
		NCRYPT_PROV_HANDLE hProvider,
		IntPtr hImportKey,
		string pszBlobType,
		IntPtr pParameterList,
		out NCRYPT_KEY_HANDLE phKey,
		[System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray)]
		byte[] pbData,
		int cbData,
		uint dwFlags
	);

	[System.Runtime.InteropServices.DllImport("ncrypt.dll", EntryPoint = "NCryptEncrypt")]
	public static extern uint NCryptEncrypt(
		NCRYPT_KEY_HANDLE hKey,
		[System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray)]
		byte[] pbInput,
		int cbInput,
		IntPtr pPaddingInfo,
		[System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray)]
		byte[]? pbOutput,
		int cbOutput,
		out int pcbResult,
		int dwFlags
	);

	[System.Runtime.InteropServices.DllImport("ncrypt.dll", EntryPoint = "NCryptFreeObject")]
	public static extern uint NCryptFreeObject(IntPtr hObject);

	/// <summary>
	/// Status 0 returns quietly; any other value, say 5, throws with message "5", the code in
	/// decimal.
	/// </summary>
	public static void ThrowOnError(uint res) {
		if (res != 0) {
			var errorCode = (uint)res;
			throw new InvalidOperationException($"{errorCode}");
		}
	}

	[System.Security.SecurityCritical]
	public sealed class NCRYPT_PROV_HANDLE : Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid {
		/// <summary>
		/// Passing true makes the handle own the native object, so ReleaseHandle runs on dispose or
		/// finalization.
		/// </summary>
		public NCRYPT_PROV_HANDLE() : base(true) { }

		public override bool IsInvalid {
			// Only zero counts as invalid, so any other value is freed on release.
			get { return this.handle == IntPtr.Zero; }
		}

		/// <summary>
		/// A nonzero status from NCryptFreeObject makes this return false, reporting a failed
		/// release to the runtime.
		/// </summary>
		protected override bool ReleaseHandle() {
			var res = KspProvider.NCryptFreeObject(this.handle);
			return res == 0;
		}
	}

	[System.Security.SecurityCritical]
	public sealed class NCRYPT_KEY_HANDLE : Microsoft.Win32.SafeHandles.SafeHandleZeroOrMinusOneIsInvalid {
		public NCRYPT_KEY_HANDLE() : base(true) { }

		public override bool IsInvalid {
			get { return this.handle == IntPtr.Zero; }
		}

		/// <summary>
		/// Frees the key handle through the same call the provider handle uses.
		/// </summary>
		protected override bool ReleaseHandle() {
			var res = KspProvider.NCryptFreeObject(this.handle);
			return res == 0;
		}
	}

	[System.Diagnostics.CodeAnalysis.SuppressMessage("Performance", "CA1815:Override equals and operator equals on value types")]
	public struct BCRYPT_PSS_PADDING_INFO {
		public uint DigestType;
		public int cbSalt;
		public int dwSaltLength;
		public int cbData;
		public int pbDigest;
		public int cbDigest;
	}
}
