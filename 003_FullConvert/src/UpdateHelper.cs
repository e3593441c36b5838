/*
 * Builds vendor web addresses from resource strings plus license and app-state values and opens
 * them. It also resolves per-license file paths under the local application data folder, reads and
 * writes those files as UTF-8 text or XML, and fetches the latest-version JSON into VersionInfo.
 * Every local path is built from LicenseGateway.GetCachedLicense().GetAssemblyName(), so file access depends on
 * a cached license being available. VersionInfo is an immutable value type whose equality and hash
 * cover only its two JSON fields.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json.Serialization;
using System.Threading.Tasks;
using System.Windows.Input;
using System.Xml;
using Util;
using Util.Extensions;
using Util.Helpers;
using static System.Environment;

#nullable disable

public static class UpdateHelper
{
	public static void ShowUpdateDetails()
	{
		// The whole address is one concatenated string: three resource strings with LicenseOwner
		// and ConnectionString placed between them.
		Process.Start( StringResources.GetString( -1029287296 ) + AppState.LicenseOwner() + StringResources.GetString( -1029287215 ) + AppState.ConnectionString() + StringResources.GetString( -1029243975 ) );
	}

	public static string ResolveLocalPath( string fileName )
	{
		// The license Name, a resource string and fileName are joined into one string before
		// Path.Combine, so all callers of ReadLocalText and WriteLocalText share this location
		// rule.
		return Path.Combine( GetFolderPath( SpecialFolder.LocalApplicationData ), string.Concat( LicenseGateway.GetCachedLicense().GetAssemblyName(), StringResources.GetString( -1029262457 ), fileName ) );
	}

	public static string ReadLocalText( string fileName )
	{
		return File.ReadAllText( ResolveLocalPath( fileName ), Encoding.UTF8 );
	}

	public static void WriteLocalText( string fileName, string text )
	{
		// WriteAllText replaces any existing content and creates no folders, so it throws if the
		// resolved directory does not exist.
		File.WriteAllText( ResolveLocalPath( fileName ), text, Encoding.UTF8 );
	}

	/// <summary>
	/// Unlike LoadLocalXmlDocument there is no existence check, so a missing file throws; when the
	/// text starts with an XML declaration, FirstChild is that declaration rather than the root
	/// element.
	/// </summary>
	public static XmlNode LoadLocalXmlNode( string fileName )
	{
		string text = ReadLocalText( fileName );
		XmlDocument xmlDocument = new XmlDocument();
		xmlDocument.LoadXml( text );
		return xmlDocument.FirstChild;
	}

	public static XmlDocument LoadLocalXmlDocument()
	{
		// A missing file yields null, so callers must check for it; a file that exists but holds
		// malformed XML still throws from LoadXml.
		if( !File.Exists( ResolveLocalPath( StringResources.GetString( -1029264632 ) ) ) ) {
			return null;
		}

		string xml = ReadLocalText( StringResources.GetString( -1029264632 ) );
		var xmlDocument = new XmlDocument();
		xmlDocument.LoadXml( xml );
		return xmlDocument;
	}

	public static async Task<VersionInfo> FetchLatestVersionAsync()
	{
		// The URL ends with ConnectionString and LicenseKey; JSON keys latest_downloadable_version
		// and builds_since fill the init properties, and when FromJson yields null the caller gets
		// an instance with a null version and 0 builds.
		return (await WebHelper.GetString( StringResources.GetString( -1029273880 ) + StringResources.GetString( -1029287382 ) + AppState.ConnectionString() + StringResources.GetString( -1029272348 ) + AppState.LicenseKey() )).FromJson<VersionInfo>() ?? new VersionInfo();
	}

	public static void OpenAppHomePage()
	{
		Helper.Www( StringResources.GetString( -1029287174 ) + LicenseGateway.GetCachedLicense().GetCompany() + StringResources.GetString( -1029288682 ) );
	}

	public static void OpenAppDocsPage()
	{
		Helper.Www( StringResources.GetString( -1029287174 ) + LicenseGateway.GetCachedLicense().GetCompany() + StringResources.GetString( -1029288643 ) );
	}

	public static void OpenHomePage()
	{
		Helper.Www( StringResources.GetString( -1029288660 ) );
	}

	public static void OpenContactPage()
	{
		Helper.Www( StringResources.GetString( -1029288639 ) );
	}

	public static void OpenAppReport()
	{
		Helper.Www( StringResources.GetString( -1029273880 ) + StringResources.GetString( -1029272348 ) + LicenseGateway.GetCachedLicense().GetCompany() + StringResources.GetString( -1029288561 ) + AppState.LicenseKey() );
	}

	public static void OpenVersionPage()
	{
		Helper.Www( StringResources.GetString( -1029288527 ) + AppState.ConnectionString() );
	}

	public static bool IsCtrlPressed()
	{
		// Masking with Control means Ctrl combined with Shift or Alt also returns true.
		return (Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control;
	}

	/// <summary>
	/// Immutable after construction: fields are readonly and set only through init accessors or the
	/// copy constructor used by Clone.
	/// </summary>
	public sealed class VersionInfo : IEquatable<VersionInfo>
	{
		private readonly string latestDownloadableVersion;
		private readonly int buildsSince;

		private VersionInfo( VersionInfo original )
		{
			latestDownloadableVersion = original.latestDownloadableVersion;
			buildsSince = original.buildsSince;
		}

		public VersionInfo()
		{
		}

		/// <summary>
		/// Always typeof(VersionInfo); because the class is sealed, this term never makes two
		/// instances unequal, but it still feeds the hash.
		/// </summary>
		private Type EqualityType
		{
			get { return typeof( VersionInfo ); }
		}

		[JsonPropertyName( "latest_downloadable_version" )]
		public string LatestDownloadableVersion
		{
			get { return latestDownloadableVersion; }
			init { latestDownloadableVersion = value; }
		}

		[JsonPropertyName( "builds_since" )]
		public int BuildsSince
		{
			get { return buildsSince; }
			init { buildsSince = value; }
		}

		public override string ToString()
		{
			var builder = new StringBuilder( StringResources.GetString( -1029287348 ) );
			builder.Append( StringResources.GetString( -1029270013 ) );
			// AppendMembers always returns true, so a space always precedes the closing brace.
			if( AppendMembers( builder ) ) {
				builder.Append( ' ' );
			}

			builder.Append( '}' );
			return builder.ToString();
		}

		private bool AppendMembers( StringBuilder builder )
		{
			// Throws InsufficientExecutionStackException instead of overflowing the stack when too
			// little stack remains.
			RuntimeHelpers.EnsureSufficientExecutionStack();
			builder.Append( StringResources.GetString( -1029287298 ) );
			builder.Append( (object)LatestDownloadableVersion );
			builder.Append( StringResources.GetString( -1029287269 ) );
			builder.Append( BuildsSince.ToString() );
			return true;
		}

		public static bool operator !=( VersionInfo left, VersionInfo right )
		{
			return !(left == right);
		}

		public static bool operator ==( VersionInfo left, VersionInfo right )
		{
			// Both null gives true through ReferenceEquals; a null left with a non-null right
			// gives false without calling Equals.
			return ReferenceEquals( left, right ) || (left is not null && left.Equals( right ));
		}

		public override int GetHashCode()
		{
			// Combines the type, version string and build count hashes by repeated
			// multiply-and-add, so equal instances under Equals always hash alike.
			return (EqualityComparer<Type>.Default.GetHashCode( EqualityType ) * -1521134295 + EqualityComparer<string>.Default.GetHashCode( latestDownloadableVersion )) * -1521134295 + EqualityComparer<int>.Default.GetHashCode( buildsSince );
		}

		public override bool Equals( object obj )
		{
			return Equals( obj as VersionInfo );
		}

		public bool Equals( VersionInfo other )
		{
			// Strings are compared with the default ordinal comparer, so "1.2" and "1.2 " differ;
			// a null version equals only another null version.
			return ReferenceEquals( this, other ) || (other is not null && EqualityType == other.EqualityType && EqualityComparer<string>.Default.Equals( latestDownloadableVersion, other.latestDownloadableVersion ) && EqualityComparer<int>.Default.Equals( buildsSince, other.buildsSince ));
		}

		public VersionInfo Clone()
		{
			return new VersionInfo( this );
		}
	}
}
