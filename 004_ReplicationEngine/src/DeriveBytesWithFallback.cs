/// <summary>
/// Derives key bytes through Rfc2898DeriveBytes and switches to Pbkdf2Fallback if creating it or
/// reading from it throws. The switch is stored in a static volatile flag, so after one failure
/// every instance in the process, including existing ones, uses Pbkdf2Fallback. The password, salt
/// and iteration count are kept so that a fallback deriver can be built at any time.
/// </summary>
internal sealed class DeriveBytesWithFallback : System.Security.Cryptography.DeriveBytes
{
	private static volatile bool _useLegacy;

	private System.Security.Cryptography.DeriveBytes _pbkdf2;

	private readonly byte[] _password;

	private readonly byte[] _salt;

	private readonly int _iterations;

	private int _bytesTaken;

	public DeriveBytesWithFallback(byte[] password, byte[] salt, int iterations)
	{
		_password = password;
		_salt = salt;
		_iterations = iterations;
		if (!_useLegacy)
		{
			try
			{
				_pbkdf2 = new System.Security.Cryptography.Rfc2898DeriveBytes(password, salt, iterations);
			}
			catch
			{
				_useLegacy = true;
			}
		}
		if (_pbkdf2 == null)
		{
			_pbkdf2 = new Pbkdf2Fallback(password, salt, iterations);
		}
	}

	public override byte[] GetBytes(int bytesNeeded)
	{
		byte[] retVal = null;
		if (!_useLegacy)
		{
			try
			{
				retVal = _pbkdf2.GetBytes(bytesNeeded);
			}
			catch
			{
				_useLegacy = true;
			}
		}
		// This runs on every call once the flag is set, whether this call failed or an earlier
		// instance set it. The first such call replaces the held deriver with a new one built from
		// the stored inputs, advanced past the bytes already handed out.
		if (retVal == null)
		{
			if (!(_pbkdf2 is Pbkdf2Fallback))
			{
				_pbkdf2 = new Pbkdf2Fallback(_password, _salt, _iterations);
				if (_bytesTaken > 0)
				{
					_pbkdf2.GetBytes(_bytesTaken);
				}
			}
			retVal = _pbkdf2.GetBytes(bytesNeeded);
		}
		_bytesTaken += bytesNeeded;
		return retVal;
	}

	public override void Reset()
	{
		// Neither deriver can be rewound through this class, so Reset always throws
		// NotSupportedException.
		throw new System.NotSupportedException();
	}
}
