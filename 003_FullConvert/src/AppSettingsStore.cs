/*
 * Reads and writes application options as an XML file in the application directory, then reapplies
 * trace logging and telemetry sinks. Reading and saving both run under one static lock. Exceptions
 * are logged and swallowed. Save checks for changed options before ApplyOptions calls
 * StartTracking again.
 */
using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Xml;
using Util;
using Util.Helpers;
using Util.Options.Model;
using Util.Telemetry;
using Util.Telemetry.Events;

public sealed class AppSettingsStore
{
	public AppSettingsStore()
	{
		Model.StartTracking();
	}

	/// <summary>
	/// The file name drops ".exe" anywhere in the name: "Tool.exe" gives "Tool.exe.Config.xml",
	/// which becomes "Tool.Config.xml".
	/// </summary>
	private static readonly string File =
		Path.Combine(FileHelper.AppDir, (Helper.AppFullName + ".Config.xml").Replace(".exe", string.Empty));

	/// <summary>
	/// Static, so every instance shares the lock for the one file.
	/// </summary>
	private static readonly Lock Lock = new();

	public AppOptions Model { get; } = new();

	public static bool OptionsFileExists()
	{
		return System.IO.File.Exists(File);
	}

	public void ReadOptions()
	{
		try
		{
			using (Lock.EnterScope())
			{
				// With no file, ApplyOptions is not called, so tracing and telemetry keep whatever
				// setup they already have.
				if (!OptionsFileExists())
				{
					return;
				}
				
				XmlDocument doc = new XmlDocument();
				string opt = System.IO.File.ReadAllText(File);

				doc.LoadXml(opt);

				XmlElement root = doc.DocumentElement;
				// A null root skips reading the values, but ApplyOptions still runs.
				if (root is not null)
				{
					Model.ReadXml(root, null);
				}
				
				ApplyOptions();
			}
		}
		catch (Exception ex)
		{
			Helper.DebugLog(ex, null, "readOptions()");
		}
	}

	public void Save()
	{
		try
		{
			using (Lock.EnterScope())
			{
				StringBuilder result = new StringBuilder();
				// The builder holds the whole document only after the writer is disposed, which is
				// why the file is written after this block.
				using (XmlWriter writer = XmlWriter.Create(result))
				{
					writer.WriteStartDocument();
					writer.WriteStartElement("Options");

					foreach (Option item in Model.OptionList)
					{
						writer.WriteElementString(item.Name, item.ValueString);
					}

					writer.WriteEndElement();
					writer.WriteEndDocument();
				}

				System.IO.File.WriteAllText(File, result.ToString());
				
				// Only a change to the consent option sends a telemetry event, and the event
				// carries the new consent value.
				if (Model.HasOptionChanged(Model.GetPreviewOption()))
				{
					TelemetrySvc.Send(new TelemetryChangeEvent(ConfigTelemetryConsent));
				}
				
				// A change to either the theme or the font size reapplies the appearance.
				if (Model.HasOptionChanged([Model.GetThemeOption(), Model.GetFontSizeOption()]))
				{
					AppHelpers.ApplyTheme(this);
				}
				
				ApplyOptions();
			}
		}
		catch (Exception ex)
		{
			Helper.DebugLog(ex, null, "writeOptions()");
		}
	}

	private void ApplyOptions()
	{
		Model.StartTracking();
		Helper.TraceLogCreate(ConfigTraceLog, false);
		TelemetrySvc.SinksSetupHttpSc(ConfigTelemetryConsent);
	}

	public bool ShowOnboarding { get => Model.ShowOnboarding.Value; set => Model.ShowOnboarding.Value = value; }
	/// <summary>
	/// ConfigPathOrig reads and writes the theme option's value, and ConfigPathMod reads and writes
	/// the font size option's value.
	/// </summary>
	public string ConfigPathOrig { get => Model.GetThemeOption().Value; set => Model.GetThemeOption().Value = value; }
	public string ConfigPathMod { get => Model.GetFontSizeOption().Value; set => Model.GetFontSizeOption().Value = value; }
	public bool ConfigIvSaveResult { get => Model.GetAutoSaveOption().Value; set => Model.GetAutoSaveOption().Value = value; }
	public bool ConfigIvSaveMismatches { get => Model.GetSpellCheckOption().Value; set => Model.GetSpellCheckOption().Value = value; }
	/// <summary>
	/// Both methods set the theme option through ConfigPathOrig.
	/// </summary>
	public void SetOptionSessionNone() => ConfigPathOrig = GlobalConst.SourceIndicatorWhenNone;
	public void SetOptionSessionAll() => ConfigPathOrig = GlobalConst.SourceIndicatorWhenAll;
	public bool ConfigTelemetryConsent { get => Model.GetPreviewOption().Value; set => Model.GetPreviewOption().Value = value; }
	public string ConfigTraceLog { get => Model.GetLogFileOption().Value; set => Model.GetLogFileOption().Value = value; }
}
