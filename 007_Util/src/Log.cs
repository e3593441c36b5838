/*
 * Writes timestamped error, warning, info and debug messages through System.Diagnostics.Trace. In
 * debug builds the first call adds a single console listener, so messages also reach standard
 * output. UseFolder records and creates the log folder, and LogFiles lists the application's .txt
 * files there, so Folder must be set before LogFiles is read.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace Util;

/// <summary>
/// Provides logging functions.<br/>
/// This class is based off of the Trace logging subsystem from System.Diagnostics
/// </summary>
public static class Log
{
    /// <summary>
    /// Guards against adding the console listener twice, which would print every message twice.
    /// </summary>
    private static bool _loggerAdded;
    /// <summary>Label under which failures of sending e-mail are logged (Mailer).</summary>
    public const string EmailError = nameof(EmailError);
    public static string LogFileName { get; private set; }
    public static string Folder { get; private set; }
    /// <summary>
    /// Matches every file whose name starts with the app file name and ends in .txt. For a name
    /// Tool this finds Tool.txt and Tool_1.txt.
    /// </summary>
    public static string[] LogFiles => System.IO.Directory.GetFiles(Folder, Helper.AppFileNameNoExt + "*.txt");

    public static void UseFolder(string folder)
    {
        Folder = folder;
        // A null or empty folder is still recorded, but no directory is created.
        if(string.IsNullOrEmpty(Folder))
        {
            return;
        }
        System.IO.Directory.CreateDirectory(Folder); // does nothing if already exists (thus is idempotent)
    }

    private static void AddTraceListenerIfDebug()
    {
        if(Helper.IsDebug && !_loggerAdded)
        {
            Trace.Listeners.Add(new TextWriterTraceListener(Console.Out));
            Trace.AutoFlush = true;
            _loggerAdded = true;
        }
    }

    /// <summary>
    /// Every level produces the same shape, "[local time in G format] message". The severity comes
    /// only from which Trace method the caller uses.
    /// </summary>
    private static string FormatMessage(string message, string messageType)
        => $"[{DateTime.Now:G}] {message}";

    public static void Error(string message)
    {
        AddTraceListenerIfDebug();
        Trace.TraceError(FormatMessage(message, "CRASH!: "));
    }
    public static void Crash(Exception exc)
    {
        AddTraceListenerIfDebug();
        Trace.TraceError(FormatMessage("ERR: " + exc.Message + "\r\n" + exc.StackTrace, "CRASH!: "));
    }
    public static void Exception(string context, Exception exc)
    {
        var exceptions = new List<string>();
        // Walks the chain from the first inner exception down to the deepest. The outer exception
        // is added last, so A with inner B with inner C is logged in the order B, C, A.
        for (var cexc = exc.InnerException; cexc != null; cexc = cexc.InnerException)
        {
            ProcessException(cexc, true, ref exceptions);
        }
        ProcessException(exc, false, ref exceptions);

        AddTraceListenerIfDebug();
        Trace.TraceError(FormatMessage("ERR: " + "in context: " + context + "\r\n" + string.Join("\r\n", exceptions), "CRASH!: "));

        static void ProcessException(Exception a, bool b, ref List<string> c)
        {
            var innerExceptionStr1 = b ? "Inner" : string.Empty;
            var innerExceptionStr2 = b ? "[InnerException] " : string.Empty;
            c.Add($"{innerExceptionStr1}{a.Message}\r\n{a.StackTrace}\r\n{innerExceptionStr2}");
        }
    }
    public static void Warning(string message)
    {
        AddTraceListenerIfDebug();
        Trace.TraceWarning(FormatMessage(message, "WARN: "));
    }
    public static void Info(string message)
    {
        AddTraceListenerIfDebug();
        Trace.TraceInformation(FormatMessage(message, "INFO: "));
    }
    public static void Debug(string message)
    {
        AddTraceListenerIfDebug();
        // Debug output goes through TraceInformation, the same channel Info uses.
        Trace.TraceInformation(FormatMessage(message, "DBG:  "));
    }
    [DebuggerStepThrough]
    public static void DebugLocal(string message, [CallerMemberName] string callerMemberName = "")
    {
        // Writes straight to the console and bypasses every Trace listener. The compiler fills
        // callerMemberName with the calling member's name.
        Console.WriteLine($"{DateTime.Now} {callerMemberName} {message}");
    }
}
