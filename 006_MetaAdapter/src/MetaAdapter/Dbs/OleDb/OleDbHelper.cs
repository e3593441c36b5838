/*
 * Lists the OLE DB providers registered on a Windows machine, logs that list, and sets a property
 * on an OLE DB connection string builder only when its provider exposes that key.
 * InstalledOleDbProviders collects distinct values from the enumerator column whose name matches a
 * resolved string. ReportInstalledOleDbProviders logs the list with the process bitness.
 * TrySetOleDbProperty logs whether it set the value, skipped it or failed, and never throws.
 */
using System.Data.OleDb;using System.Runtime.Versioning;using Util;
using Util.Extensions;
namespace MetaAdapter.Dbs.OleDb;

public static class OleDbHelper
{
	[SupportedOSPlatform("Windows")] public static string[] InstalledOleDbProviders()
	{
		using OleDbDataReader rdr = OleDbEnumerator.GetRootEnumerator();
		List<string> providers = new List<string>();
		while (rdr.Read())
		{
			for (int i = 0; i < rdr.FieldCount; ++i)
			{
				// Every field of every row is checked by name, so the column position does not
				// matter.
				if (rdr.GetName(i) == StringResolver.GetString(1332465882))
				{
					string provider = rdr.GetValue(i).ToString();
					// A provider listed in several rows is kept once.
					if (!providers.Contains(provider)) providers.Add(provider);
				}
			}

			providers.Sort();
		}

		rdr.Close();
		return providers.ToArray();
	}
	[SupportedOSPlatform("Windows")] public static void ReportInstalledOleDbProviders()
	{
		// Any failure, including one from the enumerator, is swallowed, so reporting never stops
		// the caller.
		try
		{
			Helper.DebugLog(string.Concat(StringResolver.GetString(1332465893), Environment.Is64BitProcess ? StringResolver.GetString(1332243277) : StringResolver.GetString(1332243131), StringResolver.GetString(1332326976), Environment.NewLine, InstalledOleDbProviders().ToJson()));
		}
		catch
		{
		}
	}
	[SupportedOSPlatform("Windows")] public static void TrySetOleDbProperty(OleDbConnectionStringBuilder connectionStringBuilder, string property, string value)
	{
		try
		{
			// Keys are lowercased and trimmed on both sides, so a stored "Data Source" matches a
			// passed " data source ", while the assignment still uses the caller's spelling.
			List<string> lowercaseKeys = connectionStringBuilder.Keys.Cast<string>().ToList().ConvertAll(key => key.ToLowerInvariant().Trim());
			if (lowercaseKeys.Contains(property.ToLowerInvariant().Trim()))
			{
				connectionStringBuilder[property] = value;
				Helper.DebugLog(StringResolver.GetString(1332465820) + property + StringResolver.GetString(1332465997) + connectionStringBuilder.Provider);
			}
			else
			{
				Helper.DebugLog(StringResolver.GetString(1332466008) + property + StringResolver.GetString(1332465997) + connectionStringBuilder.Provider);
			}
		}
		catch (Exception ex)
		{
			Helper.DebugLog(StringResolver.GetString(1332466125) + property + StringResolver.GetString(1332465997) + connectionStringBuilder.Provider, ex, functionName: StringResolver.GetString(1332466081));
		}
	}
}
