/// <summary>
/// The deriver DeriveBytesWithFallback switches to when Rfc2898DeriveBytes fails: PBKDF2 with
/// HMAC-SHA1 (RFC 2898) written out block by block, so successive GetBytes calls continue the same
/// key stream as Rfc2898DeriveBytes does.
/// </summary>
internal sealed class Pbkdf2Fallback : System.Security.Cryptography.DeriveBytes
{
	private readonly byte[] _password;
	private readonly byte[] _salt;
	private readonly int _iterations;
	private uint _block;
	private byte[] _buffer = [];
	private int _offset;

	public Pbkdf2Fallback(byte[] password, byte[] salt, int iterations)
	{
		_password = password;
		_salt = salt;
		_iterations = iterations;
	}

	public override byte[] GetBytes(int cb)
	{
		var result = new byte[cb];
		for (var written = 0; written < cb;)
		{
			if (_offset == _buffer.Length)
			{
				_buffer = NextBlock();
				_offset = 0;
			}
			var n = System.Math.Min(cb - written, _buffer.Length - _offset);
			System.Array.Copy(_buffer, _offset, result, written, n);
			_offset += n;
			written += n;
		}
		return result;
	}

	private byte[] NextBlock()
	{
		using var hmac = new System.Security.Cryptography.HMACSHA1(_password);
		_block++;
		var index = new[] { (byte)(_block >> 24), (byte)(_block >> 16), (byte)(_block >> 8), (byte)_block };
		var u = hmac.ComputeHash([.. _salt, .. index]);
		var t = (byte[])u.Clone();
		for (var i = 1; i < _iterations; i++)
		{
			u = hmac.ComputeHash(u);
			for (var j = 0; j < t.Length; j++) t[j] ^= u[j];
		}
		return t;
	}

	public override void Reset()
	{
		_block = 0;
		_buffer = [];
		_offset = 0;
	}
}
