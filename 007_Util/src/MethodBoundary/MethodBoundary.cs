/*
 * Measures, traces and guards methods woven with MethodBoundaryAspect.Fody aspects.
 * ShowDurationInOutputAttribute times calls and accumulates per-method execution counts and total
 * time in the static _Methods table, writing a numbered line through Trace once its thresholds are
 * passed. TraceLogMethodCallsAttribute formats entry, exit and exception lines and writes them
 * straight to every trace listener, deferring the write until a returned Task finishes.
 * ExceptionHandling swallows an exception and substitutes an empty collection, a ResultTuple
 * failure or a default value as the return. Static state such as cnt, _Methods and ShouldLog is
 * shared by every attributed method in the process.
 */
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading.Tasks;
using MethodBoundaryAspect.Fody.Attributes;
using Util.Extensions;

namespace Util.MethodBoundary;
#region ShowDurationInOutput
/// <summary>
/// Groups the timing and tracing attributes together with the shared sequence counter and
/// per-method statistics table they use.
/// </summary>
[DebuggerStepThrough]
public static class AttributesDebug
{
    /// <summary>
    /// This attribute indicates that the specified method or property should not be included when displaying
    /// method execution times. It can be applied to methods, classes, or properties.
    /// </summary>
    /// <remarks>
    /// Use this attribute to exclude specific methods or properties from method duration measurements, such as
    /// when collecting performance metrics for code coverage or profiling. Applying it to a class ensures that
    /// none of its methods or properties are included in such measurements. The optional level parameter allows
    /// for more granular control, indicating the depth to which the exclusion applies. This attribute does not
    /// affect method execution itself, only the reporting or tracking of execution time.
    /// </remarks>
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Class)]
    [DebuggerStepThrough]
    public sealed class DontShowDurationInOutputAttribute : Attribute
    {
        /// <summary>
        /// Backing store for level; the default of 999 stands for no depth limit.
        /// </summary>
        int _level;

        /// <summary>
        /// Initializes a new instance of the DontShowDurationInOutputAttribute class.
        /// </summary>
        /// <remarks>This attribute is typically used to exclude certain methods from being shown in the
        /// output when profiling or tracing method execution times. It can be applied to methods, properties, or
        /// classes.</remarks>
        /// <param name="level">The nesting level at which output should be suppressed. The default value is 999, which indicates no limit on
        /// nesting depth.</param>
        public DontShowDurationInOutputAttribute(int level = 999)
        {
            // Assigns through the property, so a level given here and one set later as a named
            // argument end up in the same field.
            this.level = level;
        }
        /// <summary>
        /// Gets or sets the current level value.
        /// </summary>
        public int level { get => _level; set => _level = value; }
    };

    /// <summary>
    /// Applies method boundary logic to output the duration of each method call.
    /// </summary>
    /// <remarks>Use this attribute to automatically measure and report the execution time of individual
    /// methods. When applied, timing information is output whenever the annotated method is called, which can be
    /// useful for profiling or debugging performance-critical code. The property ShouldLog can be used to
    /// globally control whether timing output is generated.</remarks>
    [DebuggerStepThrough]
    public sealed class ShowDurationInOutputAttribute : OnMethodBoundaryAspect
    {
        /// <summary>
        /// Stopwatch that finish stops and reads, so the reported duration is whatever elapsed
        /// since it was started.
        /// </summary>
        Stopwatch sw;
        /// <summary>
        /// Static switch shared by every instance. When false, OnExit returns at once, so no
        /// statistics change and nothing is written for any timed method.
        /// </summary>
        public static bool ShouldLog { get; set; } = true;
        readonly int showAllLevel;
        readonly bool showArgs;
        /// <summary>
        /// Both thresholds are compared with strict greater-than in finish, and -1 lets every call
        /// through because elapsed times are never negative. With longerThanMs 100, a 101 ms call
        /// is logged but a 100 ms call is not.
        /// </summary>
        readonly int logThresholdElapsedMs;
        readonly long logThresholdTotalElapsedMs;
        /// <summary>
        /// The initializer value true is what the second constructor leaves in place.
        /// </summary>
        readonly bool useAsyncFinish = true;
        readonly bool showSetTimes;
        readonly bool showGetTimes;
        /// <summary>
        /// Snapshot of the shared statistics taken in the latest finish and used to build the log
        /// line. The running totals themselves live in the _Methods entry.
        /// </summary>
        int _Executions;
        long _TotalTime;
        string _suffix;
        string _attributLogStr;
        /// <summary>
        /// Key into _Methods. Attributed methods that share the same string pool their executions
        /// and total time.
        /// </summary>
        string _calculatedLogStr;
        /// <summary>
        /// OnExit does its work only when this is true.
        /// </summary>
        bool _returnsTask = false;

        /// <summary>
        /// Initializes a new instance of the ShowDurationInOutputAttribute class to output method call durations for
        /// asynchronous methods.
        /// </summary>
        /// <param name="useAsyncFinish">A value indicating whether to use asynchronous completion for output. Set to <see langword="true"/> to allow output
        /// to be reported after the method's returned task completes.</param>
        /// <param name="showSetTimes">A value indicating whether to include property set operation times in the output. Set to <see
        /// langword="true"/> to show set times; otherwise, <see langword="false"/>.</param>
        /// <param name="showGetTimes">A value indicating whether to include property get operation times in the output. Set to <see
        /// langword="true"/> to show get times; otherwise, <see langword="false"/>.</param>
        public ShowDurationInOutputAttribute(bool useAsyncFinish, bool showSetTimes = false, bool showGetTimes = false)
        {
            // This constructor fixes both thresholds at -1 and turns argument display off, so
            // every completed call is reported.
            this.useAsyncFinish = useAsyncFinish;
            this.showSetTimes = showSetTimes;
            this.showGetTimes = showGetTimes;
            this.showAllLevel = 999;
            this.showArgs = false;
            this.logThresholdElapsedMs = -1;
            this.logThresholdTotalElapsedMs = -1;
        }

        /// <summary>
        /// Initializes a new instance of the ShowDurationInOutputAttribute class with thresholds for logging method
        /// execution times and argument display.
        /// </summary>
        /// <remarks>Use this attribute to automatically log method execution times or argument values for
        /// diagnostic purposes. Configure the thresholds to control which method calls are logged and whether argument
        /// details are included, which can help optimize performance monitoring and debugging workflows.</remarks>
        /// <param name="longerThanMs">The minimum duration, in milliseconds, a method call must exceed to be logged individually. Specify -1 to log
        /// all method calls regardless of duration.</param>
        /// <param name="totalLongerThanMs">The minimum cumulative duration, in milliseconds, a method must exceed to be included in the log. Specify -1
        /// to disable total duration filtering.</param>
        /// <param name="showAllLevel">The nesting level up to which method durations are reported. Specify 999 to include all nested method calls.</param>
        /// <param name="showArgs">true to include method argument values in the log output; otherwise, false.</param>
        public ShowDurationInOutputAttribute(int longerThanMs = -1, long totalLongerThanMs = -1, int showAllLevel = 999, bool showArgs = false)
        {
            // useAsyncFinish is not assigned here and keeps its initializer value of true.
            this.showAllLevel = showAllLevel;
            this.showArgs = showArgs;
            this.logThresholdElapsedMs = longerThanMs;
            this.logThresholdTotalElapsedMs = totalLongerThanMs;
        }
        public override void OnExit(MethodExecutionArgs args)
        {
            if (!ShouldLog)
            {
                return;
            }

            // Calls not flagged as returning a Task are neither counted nor reported.
            if (_returnsTask)
            {
                if (useAsyncFinish)
                {
                    // With useAsyncFinish, timing ends in a continuation of the returned Task, so
                    // the measured time covers the awaited work rather than only the synchronous
                    // part. If the return value is not a Task, control falls through to finish
                    // immediately.
                    var t = args.ReturnValue as Task;
                    if (t is not null)
                    {
                        // ContinueWith without options runs whether the task completes, faults or
                        // is cancelled, so failed async calls are also counted.
                        t.ContinueWith(x => finish(args));
                        return;
                    }
                }
                finish(args);
            }
        }
        void finish(MethodExecutionArgs args)
        {
            sw.Stop();
            var elapsed = sw.ElapsedMilliseconds;
            // An entry for _calculatedLogStr must already exist; the dictionary indexer throws
            // KeyNotFoundException otherwise.
            var sm = _Methods[_calculatedLogStr];
            ++sm.Executions;
            _Executions = sm.Executions;
            // Updates the shared entry in place and copies the result into the local snapshot.
            // With 2 earlier executions totalling 300 ms and a 150 ms call, the entry becomes 3
            // executions and 450 ms.
            _TotalTime = sm.TotalTime += elapsed;
            // Both conditions must hold: this call must exceed the per-call threshold and the
            // running total must exceed the total threshold.
            if (elapsed > logThresholdElapsedMs && _TotalTime > logThresholdTotalElapsedMs)
            {
                // Integer division, so 1000 ms over 3 executions reports avg 333. Executions was
                // just incremented, so it is at least 1 and cannot divide by zero.
                var averageDuration = _TotalTime / _Executions;
                // cnt is a process-wide sequence number shared by all timed methods and increases
                // only when a line is actually written.
                var logStr = $"{++cnt}. TIME: {_TotalTime} EXEC: {_Executions} avg: {averageDuration} ms {elapsed} {_suffix} {args.Method.Name}";
                if (showArgs)
                {
                    logStr += " (";
                    // Each argument is written as its ToString plus ", ", with null arguments
                    // contributing only the separator. Arguments 5 and "abc" produce " (5, abc,
                    // )".
                    foreach (var a in (object[])args.Arguments)
                        logStr += a?.ToString() + ", ";
                    logStr += ")";
                }

                // Goes to every registered Trace listener, such as the console listener Log adds
                // in debug builds.
                Trace.WriteLine(logStr);
            }
        }

        public override void OnException(MethodExecutionArgs args)
        {
            // Thrown exceptions take the same path as normal exits, so counts and totals include
            // calls that failed.
            OnExit(args);
        }
    }

    /// <summary>
    /// Provides usage statistics for a specific method, including execution count and cumulative execution time.
    /// </summary>
    /// <remarks>Instances of this class are typically used to monitor and analyze the performance
    /// characteristics of individual methods, such as how frequently they are called and the total time spent
    /// executing them. This information can be useful for profiling, optimization, or diagnostic purposes.</remarks>
    [DebuggerStepThrough]
    public class ShowDurationInOutput_Method
    {
        int _Executions;
        long _TotalTime;
        /// <summary>
        /// Mutated in place through the _Methods entry, so updates made by one finish are seen by
        /// the next.
        /// </summary>
        public int Executions { get => _Executions; set => _Executions = value; }
        public long TotalTime { get => _TotalTime; set => _TotalTime = value; }
    }
    /// <summary>
    /// Sequence number prefixed to every duration line, shared across all
    /// ShowDurationInOutputAttribute instances.
    /// </summary>
    static int cnt;
    /// <summary>
    /// Static, so statistics outlive individual attribute instances and persist for the life of the
    /// process.
    /// </summary>
    static readonly Dictionary<string, ShowDurationInOutput_Method> _Methods = new();

    /// <summary>
    /// Entry, exit and exception lines all share the single-line format built by LogMessage, with
    /// the event name padded into a fixed-width column.
    /// </summary>
    [DebuggerStepThrough]
    /// <summary>
    /// Specifies that method entry and exit events should be logged for the attributed method.
    /// </summary>
    /// <remarks>Apply this attribute to a method to enable automatic trace logging of method calls,
    /// including entry, exit, and exception events. The logged output can aid in debugging and diagnosing application
    /// behavior. This attribute does not affect method execution or return values; it only adds logging
    /// functionality.</remarks>
    public sealed class TraceLogMethodCallsAttribute : OnMethodBoundaryAspect
    {
        /// <summary>
        /// Specifies the severity level for a trace log message.
        /// </summary>
        private enum LogLevel { INF, ERR }
        /// <summary>
        /// Represents the type of execution event that occurs during a method's lifecycle.
        /// </summary>
        /// <remarks>The ExecEvent enumeration is typically used to indicate when a method is being
        /// entered, exited, or has encountered an exception. This can be useful for logging, instrumentation, or
        /// profiling method execution.</remarks>
        private enum ExecEvent { OnEntry, OnExit, OnException }
        /// <summary>
        /// A record that represents a trace log message with execution context and metadata.
        /// </summary>
        /// <remarks>The TraceLogEntry record is used to encapsulate information about a method's execution, including
        /// the method arguments, log level, and execution event.  This is particularly useful for
        /// logging and debugging purposes in aspect-oriented programming scenarios.</remarks>
        [DebuggerStepThrough]
        private record TraceLogEntry(
            MethodExecutionArgs Args,
            LogLevel Level,
            ExecEvent Exec
        );
        /// <summary>
        /// Produces a log message for method boundary tracing, based on the specified log entry.
        /// </summary>
        /// <remarks>The returned message includes method name and class information, current arguments,
        /// timing details, and any return or exception information as applicable. This method is used to create detailed
        /// trace output for debugging or monitoring method execution.</remarks>
        /// <param name="a">The log entry containing method information and metadata to be included in the generated message.</param>
        private static string LogMessage(TraceLogEntry a)
        {
            var argsString = new StringBuilder();
            argsString.Append('(');
            var first = true;
            // Relies on Arguments holding an object array.
            var args = (object[])a.Args.Arguments;
            foreach (var arg in args)
            {
                if (!first)
                {
                    argsString.Append(',');
                }
                first = false;
                // Arguments are joined with commas and no spaces. StringBuilder.Append skips a
                // null object, so arguments 5, null and "x" give "(5,,x)".
                argsString.Append(arg);
            }

            argsString.Append(')');

            var argsAsString = argsString.ToString();
            // Null parts vanish in the final interpolation, so a line without an exception or
            // return value ends right after the argument list.
            string exceptionString = null;
            if (a.Args.Exception is not null)
            {
                exceptionString = "[Exception]:" + Helper.StackedExceptionMessages(a.Args.Exception);
            }
            string retValString = null;
            if (a.Args.ReturnValue is not null)
            {
                // For Task-returning methods this shows the Task object's own ToString rather than
                // its result, because the text is built before the task completes.
                retValString = $"[ReturnValue]:{a.Args.ReturnValue}";
            }

            // PadRight(11) matches the length of "OnException", keeping columns aligned. A typical
            // line is "<time> - INF - OnEntry     - Worker.Run(3,abc)".
            return $"{DateTime.Now} - {a.Level} - {a.Exec.ToString().PadRight(11)} - {GetDeclaringTypeName(a.Args)}.{GetMethodName(a.Args)}{argsAsString}{exceptionString}{retValString}";
        }
        /// <summary>
        /// Gets the name of the declaring type for the method being executed, or "?unknown?" if the information is unavailable.
        /// </summary>
        /// <param name="a">The method execution arguments containing information about the method being executed.</param>
        private static string GetDeclaringTypeName(MethodExecutionArgs a) => a.Method.DeclaringType?.Name ?? "?unknown?";
        /// <summary>
        /// Gets the name of the method represented by the specified method execution arguments.
        /// </summary>
        /// <param name="a">The method execution arguments containing information about the method being executed.</param>
        private static string GetMethodName(MethodExecutionArgs a) => a.Method.Name;

        /// <summary>
        /// Constructs a new instance of the TraceLogMethodCallsAttribute class.
        /// </summary>
        /// <remarks>Use this attribute to enable tracing and logging of method calls for diagnostic or
        /// profiling purposes. This constructor does not require any parameters and provides a simple way to attribute
        /// methods for automatic call logging.</remarks>
        public TraceLogMethodCallsAttribute()
        {
        }
        /// <summary>
        /// Writes a trace log entry at the beginning of method execution with the specified method boundary arguments.
        /// </summary>
        /// <remarks>This method is typically used as part of aspect-oriented programming to enable
        /// method-level tracing without modifying the target method's code.</remarks>
        /// <param name="args">The method execution arguments containing information about the method being entered, including parameter
        /// values.</param>
        public override void OnEntry(MethodExecutionArgs args)
        {
            // Written synchronously before the method body runs, so the arguments show their
            // incoming values.
            var logEntry = new TraceLogEntry(args, LogLevel.INF, ExecEvent.OnEntry);
            DoLog(LogMessage(logEntry));
        }
        /// <summary>
        /// Handles logging and listener notification when a method exits, supporting asynchronous methods that return a
        /// Task.
        /// </summary>
        /// <remarks>If the method being exited returns a Task, logging of the exit event is performed
        /// after the task completes. All registered trace listeners are updated to ensure log entries are processed
        /// immediately, regardless of whether the method or its returned task completes synchronously or
        /// asynchronously.</remarks>
        /// <param name="args">A MethodExecutionArgs object that contains information about the method being exited, including its return
        /// value and execution context.</param>
        public override void OnExit(MethodExecutionArgs args)
        {
            var exception = args.Exception != null;
            // The level becomes ERR when the arguments record an exception, otherwise INF.
            var logEntry = new TraceLogEntry(args, exception ? LogLevel.ERR : LogLevel.INF, ExecEvent.OnExit);
            // The text is built now, capturing the arguments and return value as they are at exit.
            // Only the write is deferred.
            var logText = LogMessage(logEntry);
            if (args.ReturnValue is Task t)
            {
                // The continuation writes whatever the task's outcome. The exit line can therefore
                // appear after lines logged later by other methods.
                t.ContinueWith(x => DoLog(logText));
                return;
            }
            DoLog(logText);
        }
        /// <summary>
        /// Handles exceptions thrown during method execution and logs an error message after the method has completed.
        /// </summary>
        /// <remarks>If the method being executed returns a Task, the error logging occurs after the task
        /// completes. This ensures that asynchronous exceptions are also captured and logged appropriately.</remarks>
        /// <param name="args">The method execution arguments containing information about the exception and method context.</param>
        public override void OnException(MethodExecutionArgs args)
        {
            var logEntry = new TraceLogEntry(args, LogLevel.ERR, ExecEvent.OnException);
            // The text is built before the deferral, as in OnExit, so the exception is described
            // as it stood when the method threw.
            var logText = LogMessage(logEntry);
            if (args.ReturnValue is Task t)
            {
                t.ContinueWith(_ => DoLog(logText));
                return;
            }
            DoLog(logText);
        }
        /// <summary>
        /// Writes a log message to all registered trace listeners and optionally flushes the log immediately.
        /// </summary>
        /// <remarks>If automatic flushing is enabled for the current Trace context, the log is flushed
        /// after writing the message. This method is typically used to centralize logging output across multiple
        /// listeners.</remarks>
        /// <param name="messageText">The message text to write to each trace listener. Passing null is equivalent to passing an empty string.</param>
        private static void DoLog(string messageText)
        {
            // Writes directly to each registered listener instead of through Trace.WriteLine. If
            // no listeners are registered, nothing is written.
            foreach (TraceListener _trace in Trace.Listeners)
            {
                _trace.WriteLine(messageText ?? string.Empty);
            }
            // Flushes only when Trace.AutoFlush is on, which Log enables when it adds its console
            // listener.
            if (Trace.AutoFlush)
            {
                Trace.Flush();
            }
        }
    }
}
#endregion
/// <summary>
/// Provides an attribute for automatic exception handling and logging at the method boundary.
/// </summary>
/// <remarks>Apply ExceptionHandling to a method to enable automatic logging and configurable flow control when
/// an exception occurs. When an exception is thrown, the attribute can log the exception and modify the method's
/// execution flow, such as returning an empty value or allowing the exception to propagate. This is useful for
/// centralizing exception handling logic without requiring explicit try-catch blocks in every method.</remarks>
public class ExceptionHandling : OnMethodBoundaryAspect
{
    /// <summary>
    /// Logging is on unless turned off on the attribute.
    /// </summary>
    private bool _logException = true;
    /// <summary>
    /// The default Continue causes a substitute return value to be computed. Any other value means
    /// this aspect assigns no return value.
    /// </summary>
    private FlowBehavior _flowBehavior = FlowBehavior.Continue;

    /// <summary>
    /// Cached type objects compared by reference in OnException against the method's return type or
    /// its generic definition.
    /// </summary>
    static readonly Type voidType = typeof(void);
    static readonly Type taskType = typeof(Task);
    static readonly Type task_T_Type = typeof(Task<>);
    static readonly Type enum_T_Type = typeof(IEnumerable<>);
    static readonly Type i_list_T_Type = typeof(IList<>);
    static readonly Type list_T_Type = typeof(List<>);
    static readonly Type i_coll_T_Type = typeof(ICollection<>);
    static readonly Type collection_T_Type = typeof(System.Collections.ObjectModel.Collection<>);
    static readonly Type resultTuple_Type = typeof(ResultTuple);

    /// <summary>
    /// Gets or sets a value indicating whether exceptions should be logged when an error occurs.
    /// </summary>
    /// <remarks>Setting this property to true enables automatic logging of exceptions, which can help with
    /// debugging and diagnostics. When set to false, exceptions are not logged and will not appear in log output. This
    /// setting does not affect the propagation of exceptions; it only controls logging behavior.</remarks>
    public bool LogException
    {
        get => _logException;
        set => _logException = value;
    }

    /// <summary>
    /// Gets or sets the flow behavior that determines how the method returns after exception handling.
    /// </summary>
    public FlowBehavior FlowBehavior
    {
        get => _flowBehavior;
        set => _flowBehavior = value;
    }
    /// <summary>
    /// Handles exceptions that occur during the execution of a method, applying customized flow control and default return
    /// values as needed.
    /// </summary>
    /// <remarks>If LogException is enabled, the exception will be logged before flow control is applied.
    /// This method may modify the flow behavior and return value based on the method's return type, supporting a
    /// variety of collection and task types to prevent exceptions from propagating further up the call stack.</remarks>
    /// <param name="args">The method execution arguments containing information about the exception and method context.</param>
    public override void OnException(MethodExecutionArgs args)
    {
        // With the default Continue the exception does not reach the caller and a substitute
        // return value is chosen. Any other FlowBehavior lets the exception propagate.
        if (this.FlowBehavior == FlowBehavior.Continue)
            args.FlowBehavior = FlowBehavior.Return;
        if(LogException)
        {
            // Logging happens before the substitution, so it runs even when no substitute matches
            // the return type.
            Helper.DebugLog(args.Exception);
        }
        if (this.FlowBehavior == FlowBehavior.Continue)
        {
            var retType = ((MethodInfo)args.Method).ReturnType;
            // Void methods need no substitute.
            if (retType != voidType)
            {
                if (retType.IsGenericType)
                {
                    var genType = retType.GetGenericTypeDefinition();
                    // Only the first generic argument is examined, such as string for
                    // IList<string>.
                    var genArg = retType.GetGenericArguments()[0];
                    // Interface return types receive an empty array, which implements
                    // IEnumerable<T>, IList<T> and ICollection<T>. Only string and bool elements
                    // are handled, so IEnumerable<int> gets no substitute.
                    if (retType.IsArray || genType == enum_T_Type || genType == i_list_T_Type || genType == i_coll_T_Type)
                    {
                        if (genArg == typeof(string))
                            args.ReturnValue = Array.Empty<string>();
                        else if (genArg == typeof(bool))
                            args.ReturnValue = Array.Empty<bool>();
                    }
                    else if (genType == list_T_Type)
                    {
                        // A concrete List<T> return type needs a real List instance, because an
                        // array cannot be assigned to it.
                        if (genArg == typeof(string))
                            args.ReturnValue = new List<string>();
                        else if (genArg == typeof(bool))
                            args.ReturnValue = new List<bool>();
                    }
                    else if (genType == collection_T_Type)
                    {
                        // Collection<T> likewise needs its own instance. Other element types
                        // receive no substitute.
                        if (genArg == typeof(string))
                            args.ReturnValue = new System.Collections.ObjectModel.Collection<string>();
                        else if (genArg == typeof(bool))
                            args.ReturnValue = new System.Collections.ObjectModel.Collection<bool>();
                    }
                    else if(genType == task_T_Type && genArg == resultTuple_Type)
                    {
                        // Async methods returning Task<ResultTuple> get a failure carrying the
                        // exception, wrapped by ToTask, so awaiting callers see a failed result
                        // instead of an exception. Other generic types, such as Task<int>, receive
                        // no substitute.
                        args.ReturnValue = ResultTuple.Failure(args.Exception).ToTask();
                    }
                }
                else
                {
                    if (retType == resultTuple_Type)
                    {
                        // Synchronous ResultTuple methods receive the failure directly, carrying
                        // the caught exception.
                        args.ReturnValue = ResultTuple.Failure(args.Exception);
                    }
                    else if (retType == taskType)
                    {
                        // The non-generic Task receives a completed task so awaiting callers continue.
                        args.ReturnValue = Task.CompletedTask;
                    }
                    else
                    {
                        // Value types get a zeroed instance, so int yields 0 and bool yields
                        // false. Reference types, including string, get null.
                        args.ReturnValue = retType.IsValueType ? Activator.CreateInstance(retType) : default;
                    }
                }
            }
        }
    }

}
