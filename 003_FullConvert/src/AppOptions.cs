/*
 * Defines the application's settings as four sections of typed options, with every label,
 * description and choice read from StringResources. Field initializers build the option objects
 * before the constructor body runs. The constructor can therefore place them into the General,
 * Display, Navigation and Experimental sections and register those sections with the base Options.
 */
using Util.Options.Model;
using Util.Options.Options;

public sealed class AppOptions : Util.Options.Model.Options
{
	public readonly OptionsSection GeneralSection = new OptionsSection(StringResources.GetString(-1029263771), true);
	public readonly OptionsSection DisplaySection = new OptionsSection(StringResources.GetString(-1029263717), true);
	public readonly OptionsSection NavigationSection = new OptionsSection(StringResources.GetString(-1029263735), true);
	/// <summary>
	/// Unlike the other three sections, this one is constructed with false as its second argument.
	/// </summary>
	public readonly OptionsSection ExperimentalSection = new OptionsSection(StringResources.GetString(-1029263689), false);

	private readonly BoolOption _showOnboarding = new BoolOption(StringResources.GetString(-1029255972), StringResources.GetString(-1029263708), true, null, null);

	/// <summary>
	/// The default uses the same resource id as the first choice, so it equals that entry.
	/// </summary>
	private readonly StringSelectOption _theme = new StringSelectOption(
		StringResources.GetString(-1029263617),
		StringResources.GetString(-1029263629),
		new[] { StringResources.GetString(-1029263748), StringResources.GetString(-1029263759) },
		StringResources.GetString(-1029263748));

	/// <summary>
	/// The default again reuses the first choice's resource id.
	/// </summary>
	private readonly StringSelectOption _fontSize = new StringSelectOption(
		StringResources.GetString(-1029265125),
		StringResources.GetString(-1029265147),
		new[] {
			StringResources.GetString(-1029265098),
			StringResources.GetString(-1029265109),
			StringResources.GetString(-1029265057),
			StringResources.GetString(-1029265070)
		},
		StringResources.GetString(-1029265098));

	private readonly BoolOption _autoSave = new BoolOption(StringResources.GetString(-1029265087), StringResources.GetString(-1029265038), true, null, null);

	private readonly BoolOption _spellCheck = new BoolOption(StringResources.GetString(-1029264998), StringResources.GetString(-1029265019), true, null, null);

	private readonly BoolOption _preview = new BoolOption(StringResources.GetString(-1029264992), StringResources.GetString(-1029264941), true, null, null);

	private readonly FileOption _logFile = new FileOption(StringResources.GetString(-1029265378), StringResources.GetString(-1029265393), string.Empty, StringResources.GetString(-1029265345), null);

	private readonly BoolOption _telemetry = new BoolOption(StringResources.GetString(-1029265371), StringResources.GetString(-1029265330), true, null, null);

	public AppOptions()
	{
		GeneralSection.Add(new Option[] { GetThemeOption(), GetFontSizeOption(), GetAutoSaveOption(), GetSpellCheckOption(), ShowOnboarding });
		DisplaySection.Add((Option)GetPreviewOption());
		NavigationSection.Add((Option)GetLogFileOption());
		ExperimentalSection.Add((Option)GetTelemetryOption());
		// The sections are registered in this order, each after it has received its options.
		Add(new OptionsSection[] { GeneralSection, DisplaySection, NavigationSection, ExperimentalSection });
	}

	public BoolOption ShowOnboarding => _showOnboarding;

	public StringSelectOption GetThemeOption() => _theme;

	public StringSelectOption GetFontSizeOption() => _fontSize;

	public BoolOption GetAutoSaveOption() => _autoSave;

	public BoolOption GetSpellCheckOption() => _spellCheck;

	public BoolOption GetPreviewOption() => _preview;

	public FileOption GetLogFileOption() => _logFile;

	public BoolOption GetTelemetryOption() => _telemetry;
}
