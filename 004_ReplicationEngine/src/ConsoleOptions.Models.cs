/// <summary>
/// Holds the storage settings as one options section: a log saving strategy option set up with
/// Script, and five file path options, all registered with the section in the constructor. Each
/// getter and setter casts its option to OptionValue&lt;T&gt; and reads or writes Value on the same
/// object the section holds, so a change made through either route is seen by both.
/// </summary>
public sealed class StorageOptions : Util.Options.Model.Options
{
    /// <summary>
    /// The fields keep references to the option objects so that the typed accessors below can reach
    /// their values after the objects are added to the section.
    /// </summary>
    private readonly Util.Options.Options.FileOption firstFileOption;
    private readonly Util.Options.Options.FileOption secondFileOption;
    private readonly Util.Options.Options.FileOption thirdFileOption;
    private readonly Util.Options.Options.FileOption fourthFileOption;
    private readonly Util.Options.Options.FileOption fifthFileOption;
    private readonly Util.Options.Options.EnumOption<Util.LogSavingStrategy>
        logSavingStrategyOption;
    public
        StorageOptions()
    {
        // The section is added to these options before it has entries; the entries added at the
        // end of the constructor still land in it because the same section object is kept.
        var section = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948805616),
                                                            true);
        Add(section);
        logSavingStrategyOption =
            new Util.Options.Options.EnumOption<Util.LogSavingStrategy>(ResourceStrings
                   .GetString(-1948805592),
               ResourceStrings.GetString(-1948805160),
               Util.LogSavingStrategy.Script);
        // All five file options are built alike, with a resource string label, null third and
        // fifth arguments and one shared fourth argument; only the first uses the same string for
        // its first two arguments.
        firstFileOption =
            new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948805173),
                ResourceStrings.GetString(-1948805173),
                null,
                ResourceStrings.GetString(-1948805127),
                null);
        secondFileOption =
            new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948805147),
                ResourceStrings.GetString(-1948805228),
                null,
                ResourceStrings.GetString(-1948805127),
                null);
        thirdFileOption =
            new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948805239),
                ResourceStrings.GetString(-1948805186),
                null,
                ResourceStrings.GetString(-1948805127),
                null);
        fourthFileOption =
            new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948805205),
                ResourceStrings.GetString(-1948805291),
                null,
                ResourceStrings.GetString(-1948805127),
                null);
        fifthFileOption =
            new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948805306),
                ResourceStrings.GetString(-1948805260),
                null,
                ResourceStrings.GetString(-1948805127),
                null);
        // The order here is the order of the section's entries: the log strategy first, then the
        // file options from first to fifth.
        section.Add(logSavingStrategyOption,
              firstFileOption,
              secondFileOption,
              thirdFileOption,
              fourthFileOption,
              fifthFileOption);
    }

    /// <summary>
    /// Returns the value of the log saving strategy option
    /// </summary>
    public Util.LogSavingStrategy GetLogSavingStrategy()
    {
        // The explicit cast throws InvalidCastException if the option object is not an OptionValue
        // of the enum type.
        return ((Util.Options.Model.OptionValue<Util.LogSavingStrategy>)logSavingStrategyOption)
           .Value;
    }

    /// <summary>
    /// Sets the value of the log saving strategy option
    /// </summary>
    public void SetLogSavingStrategy(Util.LogSavingStrategy value)
    {
        ((Util.Options.Model.OptionValue<Util.LogSavingStrategy>)logSavingStrategyOption)
           .Value = value;
    }

    /// <summary>
    /// Returns the file location provided by the first file option
    /// </summary>
    public string GetFirstFilePath()
    {
        // The path is returned exactly as Value holds it, with no check here for null or empty
        // text.
        return ((Util.Options.Model.OptionValue<string>)firstFileOption).Value;
    }

    /// <summary>
    /// Sets the value of the first file option
    /// </summary>
    public void SetFirstFilePath(string value)
    {
        ((Util.Options.Model.OptionValue<string>)firstFileOption).Value = value;
    }

    /// <summary>
    /// Returns the file location provided by the second file option
    /// </summary>
    public string GetSecondFilePath()
    {
        // Same pattern as the first path; each accessor pair touches only its own option field, so
        // paths cannot cross between slots.
        return ((Util.Options.Model.OptionValue<string>)secondFileOption).Value;
    }

    /// <summary>
    /// Sets the value of the second file option
    /// </summary>
    public void SetSecondFilePath(string value)
    {
        ((Util.Options.Model.OptionValue<string>)secondFileOption).Value = value;
    }

    /// <summary>
    /// Returns the file location provided by the third file option
    /// </summary>
    public string GetThirdFilePath()
    {
        return ((Util.Options.Model.OptionValue<string>)thirdFileOption).Value;
    }

    /// <summary>
    /// Sets the value of the third file option
    /// </summary>
    public void SetThirdFilePath(string value)
    {
        ((Util.Options.Model.OptionValue<string>)thirdFileOption).Value = value;
    }

    /// <summary>
    /// Returns the file location provided by the fourth file option
    /// </summary>
    public string GetFourthFilePath()
    {
        return ((Util.Options.Model.OptionValue<string>)fourthFileOption).Value;
    }

    /// <summary>
    /// Sets the value of the fourth file option
    /// </summary>
    public void SetFourthFilePath(string value)
    {
        ((Util.Options.Model.OptionValue<string>)fourthFileOption).Value = value;
    }

    /// <summary>
    /// Returns the file location provided by the fifth file option
    /// </summary>
    public string GetFifthFilePath()
    {
        return ((Util.Options.Model.OptionValue<string>)fifthFileOption).Value;
    }

    /// <summary>
    /// Sets the value of the fifth file option
    /// </summary>
    public void SetFifthFilePath(string value)
    {
        ((Util.Options.Model.OptionValue<string>)fifthFileOption).Value = value;
    }
}
