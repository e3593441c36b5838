/*
 * Carries the CSV settings that readers and writers share: quoting, delimiters, encoding and
 * compression, on top of the base file data options. By default it uses a comma, CRLF rows and
 * UTF-8.
 */
using MetaAdapter.Dbs.Csv.NativeCsv;
using Meta.FileStorage;
using System.Text;

namespace MetaAdapter.Dbs.Csv;

public record CsvOptions : FileDataOptions
{
	private CsvQuoting quoting;
	private CsvInnerQuoting innerQuoting;
	private char delimiter = ',';
	private string rowDelimiter = "\r\n";
	private Encoding encoding = Encoding.UTF8;
	private StorageCompressionType compression;

	public CsvOptions() : base()
	{
	}

	/// <summary>
	/// Copies every private field, so a with expression or a copy keeps all CSV settings and does
	/// not fall back to the defaults.
	/// </summary>
	protected CsvOptions(CsvOptions original) : base(original)
	{
		this.quoting = original.quoting;
		this.innerQuoting = original.innerQuoting;
		this.delimiter = original.delimiter;
		this.rowDelimiter = original.rowDelimiter;
		this.encoding = original.encoding;
		this.compression = original.compression;
	}

	public CsvQuoting Quoting
	{
		get => quoting;
		set => quoting = value;
	}

	public CsvInnerQuoting InnerQuoting
	{
		get => innerQuoting;
		set => innerQuoting = value;
	}

	public char Delimiter
	{
		get => delimiter;
		set => delimiter = value;
	}
	
	public string RowDelimiter
	{
		get => rowDelimiter;
		set => rowDelimiter = string.IsNullOrEmpty(value) ? "\r\n" : value;
	}

	public Encoding Encoding
	{
		get => encoding;
		set => encoding = value;
	}

	public StorageCompressionType Compression
	{
		get => compression;
		set => compression = value;
	}
}
