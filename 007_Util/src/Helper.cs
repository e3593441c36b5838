/*
 * Shared helpers of every part: debug logging, application and assembly facts, value conversion,
 * string tests, size/unit formatting, random test values, file and process conveniences.
 * Written from what the callers in all parts use; the members follow their call sites.
 * Members that the callers also write as x.Name(...) on a string, object, byte array, Guid, date or
 * span are extension methods, so both call forms reach the one member; AsString and AsBytes, which
 * callers also call by their bare name through `using static Util.Helper` (where extension methods
 * don't import), stay plain and ObjectExtensions hands the x.AsString() form to them.
 */
using System.Buffers.Binary;
using System.Diagnostics;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.Json;
using ICSharpCode.SharpZipLib.BZip2;
using Serilog;
using Serilog.Core;

namespace Util;

public static class Helper
{
    // ---------------------------------------------------------------- debug log and console

    /// <summary>True when debug output is written (a debugger is attached, or a caller sets it).</summary>
    public static bool IsDebug { get; set; } = Debugger.IsAttached;

    /// <summary>True when the program runs as a console program.</summary>
    public static bool IsConsole { get; set; }

    /// <summary>Writes a titled entry to the debug output (Trace listeners) and, when debugging, to Log; returns the line written.</summary>
    public static string DebugLog(string title, object text, object more = null, [CallerMemberName] string functionName = null)
    {
        var sb = new StringBuilder();
        sb.Append(title);
        if (text is not null) sb.Append(' ').Append(text is Exception te ? StackedExceptionMessages(te) : text.ToString());
        if (more is not null) sb.Append(" [").Append(more is Exception me ? StackedExceptionMessages(me) : more.ToString()).Append(']');
        return Write(sb.ToString(), functionName);
    }

    /// <summary>Writes an exception with an optional title and additional information to the debug output; returns the line written.</summary>
    public static string DebugLog(Exception exception, string title = null, string additionalInfo = null, string mode = null, [CallerMemberName] string functionName = null)
    {
        var text = (title is null ? string.Empty : title + " ")
                   + (mode is null ? string.Empty : "(" + mode + ") ")
                   + StackedExceptionDetails(exception)
                   + (additionalInfo is null ? string.Empty : " [" + additionalInfo + "]");
        return Write(text, functionName);
    }

    /// <summary>Writes an exception raised while working on an object (a reader, a record...) with a title and a message.</summary>
    public static string DebugLog(Exception exception, object context, string title, string message, [CallerMemberName] string functionName = null)
        => DebugLog(exception, title, context is null ? message : message + " " + context, null, functionName);

    /// <summary>Writes any value (an exception, a record, a reader...) to the debug output; returns the line written.</summary>
    public static string DebugLog<T>(T value, string title = null, string additionalInfo = null, string mode = null, [CallerMemberName] string functionName = null)
    {
        if (value is Exception ex)
            return DebugLog(ex, title, additionalInfo, mode, functionName);
        if (value is string titleText && mode is null)
        {
            // a text first is the title, as in DebugLog(string, object, object)
            return DebugLog(titleText, (object)title, additionalInfo, functionName);
        }
        var text = (title is null ? string.Empty : title + " ")
                   + (mode is null ? string.Empty : "(" + mode + ") ")
                   + (value?.ToString() ?? "null")
                   + (additionalInfo is null ? string.Empty : " [" + additionalInfo + "]");
        return Write(text, functionName);
    }

    private static string Write(string text, string functionName)
    {
        var line = $"{DateTime.Now:HH:mm:ss.fff} {functionName}: {text}";
        Trace.WriteLine(line);
        if (IsDebug) Debug.WriteLine(line);
        return line;
    }

    /// <summary>Writes a message to the console (and the debug output).</summary>
    public static void LogConsole(string message, string details = null)
    {
        var text = details.HasText() ? message + details : message;
        Console.WriteLine(text);
        Trace.WriteLine(text);
    }

    private static bool HasText(this string s) => !string.IsNullOrWhiteSpace(s);

    /// <summary>All messages of an exception and its inner exceptions, one after the other.</summary>
    public static string StackedExceptionMessages(Exception exception)
    {
        var sb = new StringBuilder();
        for (var e = exception; e is not null; e = e.InnerException)
        {
            if (sb.Length > 0) sb.Append(" -> ");
            sb.Append(e.Message);
        }
        return sb.ToString();
    }

    /// <summary>Type, message and stack trace of an exception and its inner exceptions.</summary>
    public static string StackedExceptionDetails(Exception exception)
    {
        var sb = new StringBuilder();
        for (var e = exception; e is not null; e = e.InnerException)
        {
            if (sb.Length > 0) sb.AppendLine().Append("---> ");
            sb.Append(e.GetType().FullName).Append(": ").Append(e.Message);
            if (e.StackTrace is not null) sb.AppendLine().Append(e.StackTrace);
        }
        return sb.ToString();
    }

    /// <summary>Writes the exception's details to a crash file beside the logs.</summary>
    public static void WriteCrashDump(Exception exception)
    {
        try
        {
            var dir = Path.Combine(Path.GetTempPath(), AppFileNameNoExt ?? "app");
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, $"crash_{DateTime.Now:yyyyMMdd_HHmmss}.txt"), StackedExceptionDetails(exception));
        }
        catch (Exception e)
        {
            Trace.WriteLine(e.Message);
        }
    }

    // ---------------------------------------------------------------- Serilog loggers

    /// <summary>A Serilog logger writing to the given file.</summary>
    public static Logger LoggerGet(string path)
        => new LoggerConfiguration().MinimumLevel.Verbose().WriteTo.File(path, shared: true).CreateLogger();

    /// <summary>A Serilog logger for a file placed as the saving strategy says; null for NoLogging.</summary>
    public static Logger LoggerGet(string path, LogSavingStrategy strategy, string outputTemplate, DateTime date, string name, bool buffered)
    {
        var file = LoggerGetPath(path, strategy, date, name);
        if (file is null) return null;
        var dir = Path.GetDirectoryName(Path.GetFullPath(file));
        if (dir is not null) Directory.CreateDirectory(dir);
        if (strategy == LogSavingStrategy.Overwrite && File.Exists(file)) File.Delete(file);
        var config = new LoggerConfiguration().MinimumLevel.Verbose();
        config = outputTemplate.HasText()
            ? config.WriteTo.File(file, outputTemplate: outputTemplate, buffered: buffered)
            : config.WriteTo.File(file, buffered: buffered);
        return config.CreateLogger();
    }

    /// <summary>The file a log goes to under a saving strategy: the path itself, a timestamped folder or file; null for NoLogging.</summary>
    public static string LoggerGetPath(string path, LogSavingStrategy strategy, DateTime date, string name)
    {
        if (string.IsNullOrWhiteSpace(path) || strategy == LogSavingStrategy.NoLogging) return null;
        var stamp = date.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture);
        var dir = Path.GetDirectoryName(path) ?? string.Empty;
        var file = Path.GetFileName(path);
        return strategy switch
        {
            LogSavingStrategy.TimestampedFolder => Path.Combine(dir, name.HasText() ? stamp + "_" + name : stamp, file),
            LogSavingStrategy.TimestampedFiles => Path.Combine(dir, Path.GetFileNameWithoutExtension(file) + "_" + stamp + Path.GetExtension(file)),
            _ => path,
        };
    }

    /// <summary>Sends Trace output to the given file (appended unless overwrite).</summary>
    public static void TraceLogCreate(string path, bool overwrite)
    {
        if (string.IsNullOrWhiteSpace(path)) return;
        var dir = Path.GetDirectoryName(Path.GetFullPath(path));
        if (dir is not null) Directory.CreateDirectory(dir);
        var writer = new StreamWriter(path, !overwrite) { AutoFlush = true };
        Trace.Listeners.Add(new TextWriterTraceListener(writer));
    }

    // ---------------------------------------------------------------- application and assembly

    private static Assembly MainAssembly => Assembly.GetEntryAssembly() ?? typeof(Helper).Assembly;

    /// <summary>Which program of the family this is; the host sets it at start.</summary>
    public static AppName AppName { get; set; }

    public static string AssemblyName => MainAssembly.GetName().Name;

    public static string AssemblyFullVersion => MainAssembly.GetName().Version?.ToString() ?? "0.0.0.0";

    public static string AssemblyShortVersion => MainAssembly.GetName().Version is { } v ? $"{v.Major}.{v.Minor}" : "0.0";

    public static string AssemblyFolder => AppContext.BaseDirectory;

    /// <summary>File name of the program (with extension).</summary>
    public static string AppFullName => Path.GetFileName(Environment.ProcessPath ?? MainAssembly.Location);

    public static string AppFileNameNoExt => Path.GetFileNameWithoutExtension(AppFullName);

    public static string AppDescription
        => MainAssembly.GetCustomAttribute<AssemblyDescriptionAttribute>()?.Description is { Length: > 0 } d ? d : AssemblyName;

    public static string Architecture => RuntimeInformation.ProcessArchitecture.ToString();

    public static bool IsX64 => Environment.Is64BitProcess;

    public static string DesktopFolder => Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);

    public static void GarbageCollect() => GC.Collect();

    public static void FullGarbageCollect()
    {
        GC.Collect(GC.MaxGeneration, GCCollectionMode.Forced, true, true);
        GC.WaitForPendingFinalizers();
        GC.Collect();
    }

    /// <summary>Opens a web address in the default browser.</summary>
    public static void Www(string url) => OpenFile(url);

    /// <summary>Opens a file (or address) with the program the system associates with it.</summary>
    public static void OpenFile(this string path)
    {
        try
        {
            Process.Start(new ProcessStartInfo(path) { UseShellExecute = true });
        }
        catch (Exception ex)
        {
            DebugLog(ex, path);
        }
    }

    // ---------------------------------------------------------------- values

    /// <summary>The value as text (invariant culture); null for null and DBNull.</summary>
    public static string AsString(object value) => value switch
    {
        null or DBNull => null,
        string s => s,
        byte[] b => Encoding.UTF8.GetString(b),
        IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
        _ => value.ToString(),
    };

    /// <summary>The value as bytes: byte arrays as they are, a Guid as its 16 bytes, text as UTF-8; null for null and DBNull.</summary>
    public static byte[] AsBytes(object value) => value switch
    {
        null or DBNull => null,
        byte[] b => b,
        Guid g => g.ToByteArray(),
        string s => Encoding.UTF8.GetBytes(s),
        Stream st => ReadAll(st),
        _ => null,
    };

    private static byte[] ReadAll(Stream stream)
    {
        using var ms = new MemoryStream();
        stream.CopyTo(ms);
        return ms.ToArray();
    }

    /// <summary>Hex digits of the bytes (upper case, no prefix); null for null.</summary>
    public static string AsBytesHexString(this byte[] bytes) => bytes is null ? null : Convert.ToHexString(bytes);

    /// <summary>Bytes of a hex string, with or without a 0x prefix.</summary>
    public static byte[] ParseHexString(string hex)
    {
        if (hex is null) return null;
        if (hex.StartsWith("0x", StringComparison.OrdinalIgnoreCase)) hex = hex[2..];
        return Convert.FromHexString(hex);
    }

    /// <summary>A Guid from a Guid, its 16 bytes or its text.</summary>
    public static Guid ToGuid(this object value) => value switch
    {
        Guid g => g,
        byte[] b => new Guid(b),
        string s => Guid.Parse(s),
        null or DBNull => Guid.Empty,
        _ => Guid.Parse(value.ToString()!),
    };

    public static bool GuidTryParse(byte[] bytes, ref Guid guid)
    {
        if (bytes is not { Length: 16 }) return false;
        guid = new Guid(bytes);
        return true;
    }

    public static bool GuidTryParse(string text, ref Guid guid)
    {
        if (!Guid.TryParse(text, out var g)) return false;
        guid = g;
        return true;
    }

    /// <summary>True for the numeric CLR types.</summary>
    public static bool IsNumber(this object value) => value is sbyte or byte or short or ushort or int or uint or long or ulong or float or double or decimal;

    /// <summary>Parses a number written with either '.' or ',' as decimal separator; 0 when it isn't one.</summary>
    public static double AsDoubleSafe(ReadOnlySpan<char> text)
        => double.TryParse(text.ToString().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? d : 0d;

    public static double StrToDoubleAnyDelimiter(string text)
        => double.Parse(text.Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture);

    public static decimal StrToDecimalAnyDelimiter(string text)
        => decimal.Parse(text.Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture);

    /// <summary>Equality where null and an empty string count as the same.</summary>
    public static bool NullableEqual<T>(T a, T b)
    {
        if (a is string sa || b is string)
            return string.IsNullOrEmpty(a as string) && string.IsNullOrEmpty(b as string) || Equals(a, b);
        return EqualityComparer<T>.Default.Equals(a, b);
    }

    public static int SortSign(long a, long b) => a.CompareTo(b);

    public static uint ReverseUInt32(uint value) => BinaryPrimitives.ReverseEndianness(value);

    /// <summary>Size rounded up to a whole number of blocks.</summary>
    public static int PaddedSize(int size, int blockSize) => blockSize <= 0 ? size : (size + blockSize - 1) / blockSize * blockSize;

    /// <summary>Knuth's multiplicative string hash.</summary>
    public static ulong KnuthHash(string text)
    {
        ulong hash = 3074457345618258791ul;
        foreach (var c in text ?? string.Empty)
        {
            hash += c;
            hash *= 3074457345618258799ul;
        }
        return hash;
    }

    /// <summary>Bytes per second for a rate in megabits per second.</summary>
    public static long MbitToBytes(double mbit) => (long)(mbit * 1_000_000d / 8d);

    public static int MajorVersion(string version)
        => int.TryParse((version ?? string.Empty).Split('.', ' ', '-')[0], NumberStyles.Integer, CultureInfo.InvariantCulture, out var v) ? v : 0;

    /// <summary>True when version is at least required (dotted numbers compared part by part).</summary>
    public static bool VersionAtLeast(string version, string required)
    {
        var a = NumbersOf(version);
        var b = NumbersOf(required);
        for (var i = 0; i < Math.Max(a.Length, b.Length); i++)
        {
            var x = i < a.Length ? a[i] : 0;
            var y = i < b.Length ? b[i] : 0;
            if (x != y) return x > y;
        }
        return true;

        static int[] NumbersOf(string v) => (v ?? string.Empty).Split('.', StringSplitOptions.RemoveEmptyEntries)
            .Select(p => int.TryParse(new string(p.TakeWhile(char.IsDigit).ToArray()), out var n) ? n : 0).ToArray();
    }

    /// <summary>Parses a date/time as databases write it (invariant culture).</summary>
    public static DateTime ParseDbDateTime(this string text)
        => DateTime.Parse(text.Trim().Trim('\''), CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces);

    /// <summary>A date/time as databases write it: yyyy-MM-dd HH:mm:ss (with milliseconds when asked).</summary>
    public static string DbDateTime(this DateTime value, bool milliseconds)
        => value.ToString(milliseconds ? "yyyy-MM-dd HH:mm:ss.fff" : "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);

    // ---------------------------------------------------------------- strings

    public static bool StrEqI(this string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);

    public static bool StrEqAnyI(this string value, params string[] candidates) => candidates.Any(c => StrEqI(value, c));

    public static string StrLeft(this string text, int length) => text is null || text.Length <= length ? text : text[..length];

    public static bool IsEnclosed(this ReadOnlySpan<char> text, char open, char close)
        => text.Length >= 2 && text[0] == open && text[^1] == close;

    public static bool IsEnclosedWithParens(string text) => IsEnclosed(text, '(', ')');

    /// <summary>Removes one pair of the given delimiters around the text.</summary>
    public static string WithoutDelimiters(this string text, char open, char close)
        => text is not null && IsEnclosed(text, open, close) ? text[1..^1] : text;

    /// <summary>Removes every pair of the given delimiters around the text.</summary>
    public static string TrimWrapping(string text, char open, char close)
    {
        while (text is not null && IsEnclosed(text, open, close)) text = text[1..^1];
        return text;
    }

    /// <summary>Removes wrapping parentheses, as in a default value ((0)).</summary>
    public static string TrimWrappingBrackets(this string text) => TrimWrapping(text?.Trim(), '(', ')');

    public static string TrimWrappingSingleQuotes(this string text) => TrimWrapping(text?.Trim(), '\'', '\'');

    /// <summary>The text between the first open and the last close delimiter.</summary>
    public static string ExtractSpanExclusive(this string text, char open, char close)
    {
        if (text is null) return null;
        var start = text.IndexOf(open);
        var end = text.LastIndexOf(close);
        return start < 0 || end <= start ? text : text.Substring(start + 1, end - start - 1);
    }

    public static string CommaSeparatedArray<T>(this IEnumerable<T> items) => items is null ? string.Empty : string.Join(", ", items);

    /// <summary>Joins two WHERE conditions with AND; either may be empty.</summary>
    public static string MergeWhereClauses(string first, string second)
    {
        if (string.IsNullOrWhiteSpace(first)) return second;
        if (string.IsNullOrWhiteSpace(second)) return first;
        return $"({first}) AND ({second})";
    }

    /// <summary>The first eight characters of an id.</summary>
    public static string Shortened(this Guid id) => id.ToString("N")[..8];

    public static string Shortened(string id) => id is null || id.Length <= 8 ? id : id[..8];

    public static string Shortened(object id) => Shortened(id?.ToString());

    public static string FileNameWithExtension(string fileName, string extension) => Path.ChangeExtension(fileName, extension);

    public static string ChangeFileExtension(string fileName, string extension) => Path.ChangeExtension(fileName, extension);

    // ---------------------------------------------------------------- plurals and units

    private static string Plural(string word, double count) => Math.Abs(count) == 1d || string.IsNullOrEmpty(word) ? word : word + "s";

    /// <summary>"1 table", "2 tables".</summary>
    public static string Pluralize(long count, string word) => $"{count.ToString(CultureInfo.InvariantCulture)} {Plural(word, count)}";

    /// <summary>Like Pluralize, with thousands separators: "12,345 rows".</summary>
    public static string PluralizeN(long count, string word) => $"{count.ToString("N0", CultureInfo.InvariantCulture)} {Plural(word, count)}";

    /// <summary>The unit only, in the form that agrees with the count.</summary>
    public static string PluralizeUnit(double count, string unit) => Plural(unit, count);

    private static readonly string[] byteUnits = ["B", "KB", "MB", "GB", "TB", "PB"];
    private static readonly string[] sizeUnits = ["", "K", "M", "B", "T"];

    private static (double amount, string unit) Scale(double value, string[] units, double step)
    {
        var i = 0;
        while (Math.Abs(value) >= step && i < units.Length - 1)
        {
            value /= step;
            i++;
        }
        return (value, units[i]);
    }

    private static double Round(double value, int digits) => Math.Round(value, Math.Clamp(digits, 0, 15));

    /// <summary>Bytes as amount and unit: 1536 → ("1.5", "KB").</summary>
    public static (string size, string unit) ByteUnitSize(double bytes, int digits)
    {
        var (a, u) = Scale(bytes, byteUnits, 1024d);
        return (Round(a, digits).ToString(CultureInfo.InvariantCulture), u);
    }

    /// <summary>Bytes as amount and unit with an optional suffix: 1536 → (1.5, "KB/s").</summary>
    public static (double size, string unit) ByteUnitSize(double bytes, string suffix = null)
    {
        var (a, u) = Scale(bytes, byteUnits, 1024d);
        return (Round(a, 1), u + suffix);
    }

    public static (double size, string unit) ByteUnitSize1(double bytes, int digits)
    {
        var (a, u) = Scale(bytes, byteUnits, 1024d);
        return (Round(a, digits), u);
    }

    public static (double size, string unit) ByteUnitSize1(double bytes, string suffix, int digits = 1)
    {
        var (a, u) = Scale(bytes, byteUnits, 1024d);
        return (Round(a, digits), u + suffix);
    }

    /// <summary>Bytes as one text: 1536 → "1.5 KB".</summary>
    public static string ByteUnitSizeCombined(double bytes, int digits = 1)
    {
        var (a, u) = Scale(bytes, byteUnits, 1024d);
        return $"{Round(a, digits).ToString(CultureInfo.InvariantCulture)} {u}";
    }

    /// <summary>A count as amount and unit: 12500 → (12.5, "K").</summary>
    public static (double amount, string unit) SizeToSizeUnit(double count) => SizeToSizeUnitExpanded(count, 1);

    public static (double amount, string unit) SizeToSizeUnitExpanded(double count, int digits = 1) => SizeToSizeUnitExpanded(count, null, digits);

    public static (double amount, string unit) SizeToSizeUnitExpanded(double count, string suffix, int digits = 1)
    {
        var (a, u) = Scale(count, sizeUnits, 1000d);
        return (Round(a, digits), u + suffix);
    }

    public static (double amount, string unit) SizeToSizeUnitExpanded1(double count, int digits = 1) => SizeToSizeUnitExpanded(count, null, digits);

    public static (double amount, string unit) SizeToSizeUnitExpanded1(double count, string suffix, int digits = 1) => SizeToSizeUnitExpanded(count, suffix, digits);

    /// <summary>A count as one text: 12500 → "12.5 K".</summary>
    public static string SizeToSizeUnitCombined(double count, int digits = 1)
    {
        var (a, u) = Scale(count, sizeUnits, 1000d);
        return $"{Round(a, digits).ToString(CultureInfo.InvariantCulture)} {u}".TrimEnd();
    }

    // ---------------------------------------------------------------- random test values

    /// <summary>The shared random generator for test values.</summary>
    public static Random RandomGenerator { get; } = new Random();

    /// <summary>Prefix of the names of scratch tables and files.</summary>
    public static string RandomTablePrefix => "tmp_";

    public static string RandomString(int length, bool unicode = false)
    {
        var sb = new StringBuilder(length);
        for (var i = 0; i < length; i++)
            sb.Append(unicode && RandomGenerator.Next(4) == 0 ? (char)RandomGenerator.Next(0xC0, 0x250) : (char)RandomGenerator.Next('a', 'z' + 1));
        return sb.ToString();
    }

    public static byte[] RandomBytes(int length)
    {
        var data = new byte[length];
        RandomGenerator.NextBytes(data);
        return data;
    }

    // ---------------------------------------------------------------- files, network, streams

    /// <summary>True for this machine's own names and addresses.</summary>
    public static bool IsLocalhost(string server)
    {
        if (string.IsNullOrWhiteSpace(server)) return true;
        var host = server.Split('\\', ',', ':')[0].Trim();
        return host is "." or "(local)" or "(localdb)" || StrEqAnyI(host, "localhost", "127.0.0.1", "::1", Environment.MachineName)
               || IPAddress.TryParse(host, out var ip) && IPAddress.IsLoopback(ip);
    }

    /// <summary>True for a rooted path that isn't a network (UNC) path.</summary>
    public static bool IsLocalPath(string path)
        => !string.IsNullOrWhiteSpace(path) && Path.IsPathRooted(path) && !path.StartsWith(@"\\") && !path.StartsWith("//");

    /// <summary>True when the path lies on a fixed drive of this machine.</summary>
    public static bool IsPathOnLocalDrive(string path)
    {
        if (!IsLocalPath(path)) return false;
        try
        {
            var full = Path.GetFullPath(path);
            return DriveInfo.GetDrives().Where(d => d.DriveType == DriveType.Fixed || d.DriveType == DriveType.Ram)
                .Any(d => full.StartsWith(d.RootDirectory.FullName, StringComparison.OrdinalIgnoreCase));
        }
        catch (Exception)
        {
            return false;
        }
    }

    /// <summary>Creates the folder of a file path (and its parents).</summary>
    public static ResultTuple ForceCreateDirectory(string filePath)
    {
        try
        {
            var dir = Path.GetDirectoryName(filePath);
            if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
            return ResultTuple.Success;
        }
        catch (Exception ex)
        {
            return ResultTuple.Failure(ex, nameof(ForceCreateDirectory));
        }
    }

    /// <summary>A TCP port that is free on the loopback interface now.</summary>
    public static int FreeTcpPort()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        return port;
    }

    /// <summary>Size of the file in bytes; 0 when there is no such file.</summary>
    public static long GetFileSize(this string path)
    {
        var info = new FileInfo(path);
        return info.Exists ? info.Length : 0;
    }

    /// <summary>Everything left in the stream, read from where it stands.</summary>
    public static byte[] ToFullByteArray(this Stream stream) => ReadAll(stream);

    public static async Task<byte[]> ToFullByteArrayAsync(Stream stream)
    {
        using var ms = new MemoryStream();
        await stream.CopyToAsync(ms).ConfigureAwait(false);
        return ms.ToArray();
    }

    public static byte[] Bzip2(byte[] data)
    {
        using var output = new MemoryStream();
        using (var bz = new BZip2OutputStream(output) { IsStreamOwner = false })
            bz.Write(data, 0, data.Length);
        return output.ToArray();
    }

    public static byte[] Bunzip2(byte[] data)
    {
        using var input = new MemoryStream(data);
        using var bz = new BZip2InputStream(input);
        return ReadAll(bz);
    }

    private static readonly HttpClient httpClient = new();

    /// <summary>Posts the data as JSON and reads the JSON answer.</summary>
    public static async Task<T> PostJsonAsync<T>(string url, object data)
    {
        using var content = new StringContent(JsonSerializer.Serialize(data), Encoding.UTF8, "application/json");
        using var response = await httpClient.PostAsync(url, content).ConfigureAwait(false);
        response.EnsureSuccessStatusCode();
        var json = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
        return JsonSerializer.Deserialize<T>(json, new JsonSerializerOptions { PropertyNameCaseInsensitive = true });
    }
}
