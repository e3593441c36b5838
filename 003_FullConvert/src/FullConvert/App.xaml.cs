/*
 * Sends all unhandled exceptions, whether raised on the UI dispatcher or elsewhere in the app
 * domain, into one crash path that sends crash telemetry and writes a dump. It also makes WPF
 * elements use the current culture's language. On exit it sends a stop event before clearing the
 * telemetry sinks.
 */
using System.Windows;
using System.Windows.Markup;
using System.Windows.Threading;
using Util;
using Util.Telemetry;
using Util.Telemetry.Events;

namespace FullConvert;

/// <summary>
///   Interaction logic for App.xaml
/// </summary>
public partial class App
{
    public App()
    {
        AppDomain.CurrentDomain.UnhandledException += OnCurrentDomainUnhandledException;
        Dispatcher.UnhandledException += OnDispatcherUnhandledException;
        // Overriding the default Language metadata for every FrameworkElement makes WPF format
        // numbers and dates in bindings with the user's culture instead of en-US.
        FrameworkPropertyMetadata propertyMetadata = new(XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag));
        FrameworkElement.LanguageProperty.OverrideMetadata(typeof(FrameworkElement), propertyMetadata);
        // The Caliburn.Micro bootstrapper hooks this application's Startup and shows the shell.
        _ = new global::App.Controls.App();
    }

    private static void OnCurrentDomainUnhandledException(object sender, UnhandledExceptionEventArgs unhandledExceptionEventArgs)
    {
        // ExceptionObject is typed as object and may not be an Exception, so the fallback ensures
        // HandleCrash always receives a non-null exception.
        HandleCrash(unhandledExceptionEventArgs.ExceptionObject as Exception ?? new ApplicationException("UnhandledException in AppUI"));
    }

    private static void OnDispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs exceptionEventArgs)
    {
        // Marking the exception as handled stops the dispatcher from ending the process, so the
        // app keeps running after the crash is recorded.
        exceptionEventArgs.Handled = true;
        HandleCrash(exceptionEventArgs.Exception);
    }

    public void AppExit(object sender, ExitEventArgs exitEventArgs)
    {
        TelemetrySvc.Send(new AppStopEvent());
        // Sinks are cleared only after the stop event is sent, so that event still reaches them.
        TelemetrySvc.SinksClear();
    }

    private static void HandleCrash(Exception ex)
    {
        // Send telemetry and log error:
        TelemetrySvc.Send(new AppCrashEvent(ex));
        Helper.WriteCrashDump(ex);
    }
}
