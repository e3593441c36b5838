/*
 * Holds the options for a SIARD export. The descriptive archive metadata is set once at creation.
 * The SIARD version is V22 by default, LOBs are inlined up to 1024 bytes by default, and the
 * options also include a normalized LOB folder and a compression level. ParseSiardCompressionLevel
 * reads the compression level from its display text.
 */
namespace Meta.Databases.Siard;

[System.Diagnostics.DebuggerDisplay("Description: {Description}")]
public record SiardConnInfo
{
	#region properties

	private readonly string description = string.Empty;
	private readonly string archiver = string.Empty;
	private readonly string archiverContact = string.Empty;
	private readonly string dataOwner = string.Empty;
	private readonly string dataOriginTimespan = string.Empty;

	public string Description
	{
		get => this.description;
		init => this.description = value;
	}

	public string Archiver
	{
		get => this.archiver;
		init => this.archiver = value;
	}

	public string ArchiverContact
	{
		get => this.archiverContact;
		init => this.archiverContact = value;
	}

	public string DataOwner
	{
		get => this.dataOwner;
		init => this.dataOwner = value;
	}

	public string DataOriginTimespan
	{
		get => this.dataOriginTimespan;
		init => this.dataOriginTimespan = value;
	}

	public SiardVersion Version { get; set; } = SiardVersion.V22;
	public bool InlineLob { get; set; } = true;
	public int? InlineLobMaxBytes { get; set; } = 1024;

	private readonly string lobFolder = null;
	public string LobFolder
	{
		get => lobFolder;
		init
		{
			// Slashes are trimmed from both ends, then backslashes, and when content remains one
			// '/' is appended, so "/lobs/" becomes "lobs/"; null stays null.
			lobFolder = value?.Trim('/').Trim('\\');
			if (lobFolder.HasContent())
				lobFolder += '/';
		}
	}

	private readonly SiardCompressionLevel compressionLevel = SiardCompressionLevel.Fastest;

	public SiardCompressionLevel SiardCompressionLevel
	{
		get => this.compressionLevel;
		init => this.compressionLevel = value;
	}

	#endregion
	/// <summary>
	/// Maps the three display labels to levels; any other text, null included, makes the switch
	/// expression throw.
	/// </summary>
	public static SiardCompressionLevel ParseSiardCompressionLevel(string siardCompressionLevelDescription) => siardCompressionLevelDescription switch
	{
		"No compression" => SiardCompressionLevel.NoCompression,
		"Optimal compression" => SiardCompressionLevel.Optimal,
		"Fast compression" => SiardCompressionLevel.Fastest
	};
}
