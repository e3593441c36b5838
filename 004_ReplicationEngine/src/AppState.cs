/*
 * Keeps the program-wide state of the conversion run in static fields behind get and set methods,
 * and builds status text from those fields. Callers write values through the setters, and the
 * three Build methods read them back and join them with resource strings looked up by number. Only
 * SetActive notifies listeners: subscribers registered through AddPropertyChanged hear about that
 * one flag, while every other setter changes its field silently. ResetFlags clears just the loaded
 * and read-only flags and leaves paths, times and every other value in place.
 */
using System.Collections.Frozen;
using System.ComponentModel;
using Meta;
using Util;
using Util.Extensions;
using Helper = Util.Helper;

internal static class AppState
{
    /// <summary>
    /// Holds the combined subscriber list. The field is replaced as a whole and never edited in
    /// place, so a reader always sees a complete delegate or null.
    /// </summary>
    private static PropertyChangedEventHandler? _propertyChanged = null;
    private static bool _isActive;
    private static string? _title;
    private static string? _subtitle;
    private static string? _authorName;
    private static string? _versionText;
    private static bool _isLoaded;
    private static string? _sourcePath;
    private static string? _targetPath;
    private static string? _outputPath;
    /// <summary>
    /// Read by IsOutdated. While it keeps its default value the state counts as outdated, because
    /// that date falls before any real day.
    /// </summary>
    private static DateTime _startTime;
    private static DateTime _endTime;
    private static string? _userName;
    private static string? _serverName;
    private static string? _databaseName;
    private static string? _connectionText;
    private static string? _errorText;
    private static bool _isDirty;
    private static bool _isReadOnly;
    private static bool _isBusy;
    private static bool _isCancelled;
    /// <summary>
    /// Returned as is by GetSupportedEngineTypes. A frozen set offers no way to modify it, so every
    /// caller can share this one instance.
    /// </summary>
    private static readonly FrozenSet<EngineType> _supportedEngineTypes;
    private static readonly FrozenSet<EngineType> _reservedEngineTypes;

    #region Delegates and Events

    //
    // Events
    //
    internal static void AddPropertyChanged(PropertyChangedEventHandler value)
    {
        // Adds without a lock by combining the handler with a snapshot and publishing only if the
        // field still holds that snapshot. If another thread swapped the field first,
        // CompareExchange returns the newer list and the loop retries on it, so no subscription is
        // lost.
        PropertyChangedEventHandler? propertyChanged = _propertyChanged;
        PropertyChangedEventHandler? @is;
        do
        {
            @is = propertyChanged;
            PropertyChangedEventHandler? value2 = (PropertyChangedEventHandler?)Delegate.Combine(@is, value);
            propertyChanged = Interlocked.CompareExchange(ref _propertyChanged, value2, @is);
        }
        while (!object.ReferenceEquals(propertyChanged, @is));
    }

    internal static void RemovePropertyChanged(PropertyChangedEventHandler value)
    {
        // Uses the same retry loop as AddPropertyChanged. Delegate.Remove drops the last matching
        // entry, leaves the list unchanged when value is absent, and yields null once the last
        // subscriber is gone.
        PropertyChangedEventHandler? propertyChanged = _propertyChanged;
        PropertyChangedEventHandler? @is;
        do
        {
            @is = propertyChanged;
            PropertyChangedEventHandler? value2 = (PropertyChangedEventHandler?)Delegate.Remove(@is, value);
            propertyChanged = Interlocked.CompareExchange(ref _propertyChanged, value2, @is);
        }
        while (!object.ReferenceEquals(propertyChanged, @is));
    }

    private static void RaisePropertyChanged(string propertyName)
    {
        // The null-conditional reads the field once, so a subscriber removed during the call
        // cannot cause a null invoke. The sender is null because the state is static.
        _propertyChanged?.Invoke(null, new PropertyChangedEventArgs(propertyName));
    }

    #endregion Delegates and Events

    #region Accessors

    internal static bool IsActive()
    {
        return _isActive;
    }

    internal static void SetActive(bool value)
    {
        _isActive = value;
        RaisePropertyChanged(ResourceStrings.GetString(-1948833476));
    }

    internal static string? GetTitle()
    {
        return _title;
    }

    internal static void SetTitle(string? value)
    {
        _title = value;
    }

    internal static string? GetSubtitle()
    {
        return _subtitle;
    }

    internal static void SetSubtitle(string? value)
    {
        _subtitle = value;
    }

    internal static string? GetAuthorName()
    {
        return _authorName;
    }

    internal static void SetAuthorName(string? value)
    {
        _authorName = value;
    }

    internal static string? GetVersionText()
    {
        return _versionText;
    }

    internal static void SetVersionText(string? value)
    {
        _versionText = value;
    }

    internal static bool IsLoaded()
    {
        return _isLoaded;
    }

    internal static void SetLoaded(bool value)
    {
        _isLoaded = value;
    }

    internal static string? GetSourcePath()
    {
        return _sourcePath;
    }

    internal static void SetSourcePath(string? value)
    {
        _sourcePath = value;
    }

    internal static string? GetTargetPath()
    {
        return _targetPath;
    }

    internal static void SetTargetPath(string? value)
    {
        _targetPath = value;
    }

    internal static string? GetOutputPath()
    {
        return _outputPath;
    }

    internal static void SetOutputPath(string? value)
    {
        _outputPath = value;
    }

    internal static DateTime GetStartTime()
    {
        return _startTime;
    }

    internal static void SetStartTime(DateTime value)
    {
        _startTime = value;
    }

    internal static DateTime GetEndTime()
    {
        return _endTime;
    }

    internal static void SetEndTime(DateTime value)
    {
        _endTime = value;
    }

    internal static string? GetUserName()
    {
        return _userName;
    }

    internal static void SetUserName(string? value)
    {
        _userName = value;
    }

    internal static string? GetServerName()
    {
        return _serverName;
    }

    internal static void SetServerName(string? value)
    {
        _serverName = value;
    }

    internal static string? GetDatabaseName()
    {
        return _databaseName;
    }

    internal static void SetDatabaseName(string? value)
    {
        _databaseName = value;
    }

    internal static string GetDatabaseVersionLabel()
    {
        // A null database name joins as empty text, so the label then begins with the separator.
        return GetDatabaseName() + ResourceStrings.GetString(-1948806353) + Helper.AssemblyFullVersion;
    }

    internal static string? GetConnectionText()
    {
        return _connectionText;
    }

    internal static void SetConnectionText(string? value)
    {
        _connectionText = value;
    }

    internal static string? GetErrorText()
    {
        return _errorText;
    }

    internal static void SetErrorText(string? value)
    {
        _errorText = value;
    }

    internal static bool IsDirty()
    {
        return _isDirty;
    }

    internal static void SetDirty(bool value)
    {
        _isDirty = value;
    }

    internal static bool IsReadOnly()
    {
        return _isReadOnly;
    }

    internal static void SetReadOnly(bool value)
    {
        _isReadOnly = value;
    }

    internal static bool IsOutdated()
    {
        // Compares calendar days only: a start at 23:59 yesterday counts as outdated, while a
        // start at 00:01 today does not.
        return GetStartTime().Date < DateTime.Today.Date;
    }

    internal static bool IsBusy()
    {
        return _isBusy;
    }

    internal static void SetBusy(bool value)
    {
        _isBusy = value;
    }

    internal static bool IsCancelled()
    {
        return _isCancelled;
    }

    internal static void SetCancelled(bool value)
    {
        _isCancelled = value;
    }

    #endregion Accessors

    //
    // Public Methods
    //
    internal static void ResetFlags()
    {
        // Clears only these two flags. Busy, cancelled, dirty and all text fields keep their
        // values.
        SetLoaded(false);
        SetReadOnly(false);
    }

    internal static string BuildConnectionLabel(string? uError)
    {
        // Starts from the output path, or from empty text when none is set, then appends one of
        // two markers chosen by process bitness.
        string text = GetOutputPath() ?? string.Empty;
        if (Environment.Is64BitProcess)
        {
            text += ResourceStrings.GetString(-1948833502);
        }
        else
        {
            text += ResourceStrings.GetString(-1948833486);
        }
        if (IsActive())
        {
            text += ResourceStrings.GetString(-1948832046);
        }
        if (Helper.IsDebug)
        {
            text += ResourceStrings.GetString(-1948832063);
        }
        // When HasContent accepts the error, it is wrapped between two fixed pieces at the end.
        // Otherwise the label ends after the flag markers.
        if (uError.HasContent())
        {
            return text + ResourceStrings.GetString(-1948832016) + uError + ResourceStrings.GetString(-1948832021);
        }
        return text;
    }

    internal static string BuildStatusLabel()
    {
        // There are three outcomes. Not loaded gives empty text. Loaded but inactive gives the
        // title between two fixed pieces. Loaded and active returns a fixed string, and the title
        // text built here is dropped.
        string text = (IsLoaded() ? (ResourceStrings.GetString(-1948805685) + GetTitle() + ResourceStrings.GetString(-1948832029)) : string.Empty);
        if (IsLoaded() && IsActive())
        {
            return ResourceStrings.GetString(-1948832108);
        }
        return text;
    }

    internal static string BuildDateStatus()
    {
        string text = ((!IsActive()) ? ResourceStrings.GetString(-1948832095) : ResourceStrings.GetString(-1948832173));
        // This is built even when the dirty branch below returns something else. The long date
        // uses the current culture, and Replace swaps every occurrence of one resource piece for
        // the closing piece across the whole string, including the date.
        string text2 = (IsLoaded() ? (text + ResourceStrings.GetString(-1948832185) + GetEndTime().ToLongDateString() + ResourceStrings.GetString(-1948809089)).Replace(ResourceStrings.GetString(-1948799996), ResourceStrings.GetString(-1948809089)) : string.Empty);
        // A loaded, dirty state reports the active-dependent phrase plus a fixed suffix, with no
        // date. When not loaded, the result is empty text either way.
        if (IsLoaded() && IsDirty())
        {
            return text + ResourceStrings.GetString(-1948832141);
        }
        return text2;
    }

    internal static FrozenSet<EngineType> GetSupportedEngineTypes()
    {
        return _supportedEngineTypes;
    }

    internal static FrozenSet<EngineType> GetReservedEngineTypes()
    {
        return _reservedEngineTypes;
    }
}
