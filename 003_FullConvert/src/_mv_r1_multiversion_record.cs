/*
 * Keeps process-wide application state in static fields: a run flag, connection details, license
 * data, product labels and two fixed sets of engine types, each read and written through paired
 * methods. Only the run flag raises a change notification, through a handler list that subscribers
 * join and leave without locking. Several methods derive display text from this state: a title, a
 * status line and an expiry line. ValueRecord is a record-style class that adds no data to
 * RecordBase and leaves printing, hashing and equality to the base.
 */
using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using Meta;
using Util.Extensions;

internal static class AppState
{
    /// <summary>
    /// Combined delegate of all subscribers; AddPropertyChanged and RemovePropertyChanged replace
    /// it with a new delegate rather than changing it in place.
    /// </summary>
    private static PropertyChangedEventHandler propertyChanged;
    private static bool isRunning = false;

    // Engine info
    private static string serverName = "Unknown";
    private static string databaseName = "Unknown";
    private static string userName = "Unknown";
    private static string connectionString = string.Empty;
    private static bool isLicensed = false;

    private static string licenseKey = string.Empty;
    private static string licenseOwner = string.Empty;
    private static string licenseEmail = string.Empty;

    // License info
    private static DateTime licenseIssued = DateTime.UtcNow.AddDays(30);
    private static DateTime licenseExpiry = DateTime.UtcNow.AddDays(30);
    private static string productEdition = "Evaluation";
    private static string buildLabel = string.Empty;
    private static string productVersion = string.Empty;

    private static string contactName = "No Table Selected";

    private static string contactEmail = "No Release Selected";

    // License state properties
    private static bool isEvaluation = false;
    private static bool isDemoMode = false;
    private static bool isPremium = false;
    private static bool isSupportActive = false;

    /// <summary>
    /// The initializer lists the same engine type twice; a HashSet keeps one copy, so the frozen
    /// set has one member. restrictedEngines is built the same way.
    /// </summary>
    private static readonly FrozenSet<EngineType> supportedEngines = new HashSet<EngineType>()
    {
        EngineType.DB2iSeries,
        EngineType.DB2iSeries
    }.ToFrozenSet();

    private static readonly FrozenSet<EngineType> restrictedEngines = new HashSet<EngineType>()
    {
        EngineType.DB2zOS,
        EngineType.DB2zOS
    }.ToFrozenSet();

    /// <summary>
    /// Adds a handler without a lock. It builds a new combined delegate from the value last read
    /// and stores it only if the field still holds that value. If another thread changed the field
    /// in between, it retries with the newer value, so concurrent subscriptions are not lost.
    /// </summary>
    internal static void AddPropertyChanged(PropertyChangedEventHandler h)
    {
        PropertyChangedEventHandler current = propertyChanged;
        PropertyChangedEventHandler previous;
        do
        {
            previous = current;
            current = Interlocked.CompareExchange(ref propertyChanged, previous + h, previous);
        }
        while ((object)current != previous);
    }

    /// <summary>
    /// Same retry loop as AddPropertyChanged, but removes the handler; removing one that was never
    /// added leaves the list unchanged.
    /// </summary>
    internal static void RemovePropertyChanged(PropertyChangedEventHandler h)
    {
        PropertyChangedEventHandler current = propertyChanged;
        PropertyChangedEventHandler previous;
        do
        {
            previous = current;
            current = Interlocked.CompareExchange(ref propertyChanged, previous - h, previous);
        }
        while ((object)current != previous);
    }

    private static void OnPropertyChanged(string propertyName)
    {
        // The sender is null because the state is static, and nothing is raised when there are no
        // subscribers.
        propertyChanged?.Invoke(null, new(propertyName));
    }

    internal static bool IsRunning() => isRunning;

    internal static void SetIsRunning(bool value)
    {
        isRunning = value;
        // Only this setter raises a notification. The name sent is the field's name, "isRunning",
        // which listeners must match exactly.
        OnPropertyChanged(nameof(isRunning));
    }

    // Engine info
    internal static string ServerName() => serverName;

    internal static void SetServerName(string value) => serverName = value;
    internal static string DatabaseName() => databaseName;

    internal static void SetDatabaseName(string value) => databaseName = value;
    internal static string UserName() => userName;

    internal static void SetUserName(string value) => userName = value;
    internal static string ConnectionString() => connectionString;

    internal static void SetConnectionString(string value) => connectionString = value;

    internal static bool IsLicensed() => isLicensed;

    internal static void SetIsLicensed(bool value) => isLicensed = value;

    internal static string LicenseKey() => licenseKey;

    internal static void SetLicenseKey(string value) => licenseKey = value;
    internal static string LicenseOwner() => licenseOwner;

    internal static void SetLicenseOwner(string value) => licenseOwner = value;
    internal static string LicenseEmail() => licenseEmail;

    internal static void SetLicenseEmail(string value) => licenseEmail = value;

    // License info
    internal static DateTime LicenseIssued() => licenseIssued;

    internal static void SetLicenseIssued(DateTime value) => licenseIssued = value;
    internal static DateTime LicenseExpiry() => licenseExpiry;

    internal static void SetLicenseExpiry(DateTime value) => licenseExpiry = value;
    internal static string ProductEdition() => productEdition;

    internal static void SetProductEdition(string value) => productEdition = value;
    internal static string BuildLabel() => buildLabel;

    internal static void SetBuildLabel(string value) => buildLabel = value;
    internal static string ProductVersion() => productVersion;

    internal static void SetProductVersion(string value) => productVersion = value;

    internal static string GetFullVersion()
    {
        // If the product version is "Pro", the result is "Pro v" followed by the assembly's full
        // version; with the default empty value it starts with " v".
        var tempvar = ProductVersion() + " v" + Util.Helper.AssemblyFullVersion;
        var dravaTecVersion = tempvar;

        return dravaTecVersion;
    }

    internal static string ContactName() => contactName;

    internal static void SetContactName(string value) => contactName = value;
    internal static string ContactEmail() => contactEmail;

    internal static void SetContactEmail(string value) => contactEmail = value;
    // License state properties
    internal static bool IsEvaluation() => isEvaluation;

    internal static void SetIsEvaluation(bool value) => isEvaluation = value;
    internal static bool IsDemoMode() => isDemoMode;

    internal static void SetIsDemoMode(bool value) => isDemoMode = value;
    /// <summary>
    /// True only once the issue date, compared by day, is before today; with the default issue date
    /// 30 days ahead it is false.
    /// </summary>
    internal static bool IsLicenseOutdated() => LicenseIssued().Date < DateTime.Today.Date;

    internal static bool IsPremium() => isPremium;

    internal static void SetIsPremium(bool value) => isPremium = value;
    internal static bool IsSupportActive() => isSupportActive;

    internal static void SetIsSupportActive(bool value) => isSupportActive = value;

    /// <summary>
    /// Example: with an empty email, a 64-bit process, not running, not a debug build and the
    /// message "Sync", the result is " x64 [Sync]". A message without content adds nothing.
    /// </summary>
    internal static string BuildTitle(string message)
    {
        // A null email counts as empty, so the title then begins with the leading space of the
        // bitness text.
        var identifier = LicenseEmail() ?? string.Empty;

        // Append bitness
        identifier += global::System.Environment.Is64BitProcess ? " x64" : " x32";

        // Append edition
        if (IsRunning())
        {
            identifier += " DDM Edition";
        }
        // Append debug flag
        if (Util.Helper.IsDebug)
        {
            identifier += " (DEBUG)";
        }
        // Append message
        if (message.HasContent())
        {
            identifier += $" [{message}]";
        }

        return identifier;
    }

    /// <summary>
    /// Clears only the licensed and demo flags; the evaluation, premium and support flags and all
    /// license texts and dates keep their values.
    /// </summary>
    internal static void ResetLicenseFlags()
    {
        // Reset state
        SetIsLicensed(value: false);
        SetIsDemoMode(value: false);
    }

    internal static string BuildStatusLine()
    {
        // Licensed gives "(server name)" and unlicensed gives empty text; when licensed and
        // running, a text looked up by id is returned instead.
        var result = IsLicensed() ? $"({ServerName()})" : string.Empty;
        if (IsLicensed() && IsRunning())
        {
            return StringResources.GetString(-1029190298);
        }

        return result;
    }

    internal static string BuildExpiryLine()
    {
        // The prefix depends only on the run flag. Unlicensed returns empty text, and licensed
        // plus evaluation returns the prefix and "(Expired)", e.g. "(Evaluation) (Expired)" when
        // not running. Otherwise the result is the prefix followed by the expiry date in long
        // format, in parentheses.
        var result = IsRunning() ? "(Demo) " : "(Evaluation) ";
        // Replace changes the text only when it contains "(Expires 1/1/1", which is replaced by
        // ")".
        var resultExt = IsLicensed() ? (result + "(Expires " + LicenseExpiry().ToLongDateString() + ")").Replace("(Expires 1/1/1", ")") : string.Empty;
        if (IsLicensed() && IsEvaluation())
        {
            return result + "(Expired)";
        }

        return resultExt;
    }

    /// <summary>
    /// Both getters return the shared frozen sets, which callers cannot modify.
    /// </summary>
    internal static FrozenSet<EngineType> GetSupportedEngines() => supportedEngines;

    internal static FrozenSet<EngineType> GetRestrictedEngines() => restrictedEngines;
}

public sealed class ValueRecord : RecordBase, IEquatable<ValueRecord>
{
    /// <summary>
    /// Copy constructor used by Clone; it adds nothing to the base copy.
    /// </summary>
    [SetsRequiredMembers]
    protected ValueRecord(ValueRecord original) : base(original)
    {
    }

    public ValueRecord()
    {
    }

    protected override Type RecordType => typeof(ValueRecord);

    public override string ToString()
    {
        var vb = new global::System.Text.StringBuilder(nameof(ValueRecord));
        vb.Append($" {{");
        if (AppendFields(vb))
        {
            vb.Append(' ');
        }
        vb.Append('}');
        return vb.ToString();
    }

    /// <summary>
    /// Prints only the base members. ToString therefore yields "ValueRecord {", the base member
    /// text, a space if the base reports members, and then "}".
    /// </summary>
    protected override bool AppendFields(global::System.Text.StringBuilder builder)
        => base.AppendFields(builder);

    public static bool operator !=(ValueRecord left, ValueRecord right) => !(left == right);

    public static bool operator ==(ValueRecord left, ValueRecord right) => ReferenceEquals(left, right) || (left is not null && left.Equals(right));

    public override int GetHashCode()
    {
        unchecked
        {
            var hashCode = base.GetHashCode();
            return hashCode;
        }
    }

    public override bool Equals(object? obj) => Equals(obj as ValueRecord);

    /// <summary>
    /// Routes a RecordBase comparison through Equals(object), where the as cast turns any argument
    /// that is not a ValueRecord into null before the typed Equals runs.
    /// </summary>
    public sealed override bool Equals(RecordBase? other) => Equals((object?)other);

    /// <summary>
    /// The same instance is equal at once; otherwise the base class compares its own members.
    /// </summary>
    public bool Equals(ValueRecord? other) => ReferenceEquals(this, other) || base.Equals((RecordBase?)other);

    public override ValueRecord Clone() => new ValueRecord(this);
}
