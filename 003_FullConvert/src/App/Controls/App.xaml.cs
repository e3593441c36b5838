/*
 * Starts the application through Caliburn.Micro and shows the shell window. The constructor runs
 * AppInitializer, starts the framework and sends binding errors to telemetry. Configure registers
 * the window manager, event aggregator and shell as singletons in one SimpleContainer, and the
 * three overrides below answer every lookup from that container. OnStartup then sets the Actipro
 * theme and blue accent before showing the shell as the root view.
 */
using System.Diagnostics;
using System.Runtime.Versioning;
using System.Windows;

using Caliburn.Micro;

using FullConvert.ViewModels;

using Microsoft.CSharp.RuntimeBinder;

using Util;
using Util.Telemetry;
using Util.Telemetry.Events;

namespace App.Controls;

[SupportedOSPlatform("Windows")]
public sealed class App : BootstrapperBase
{
  private readonly SimpleContainer _container = new();

  public App() : base(true)
  {
    // A failed initialization is only reported in a message box, and startup carries on.
    var result = AppInitializer.Initialize(false);
    if (result.IsFailure)
    {
      _ = MessageBox.Show(result.Message, "Error");
    }

    // Initialize calls Configure, so the container must be filled here before OnStartup resolves
    // the shell.
    Initialize();
    SetupTrace();
  }

  protected override void Configure()
  {
    _ = _container.Singleton<IWindowManager, WindowManager>();
    _ = _container.Singleton<IEventAggregator, EventAggregator>();
    _ = _container.Singleton<IApplicationShell, ApplicationViewModel>();
  }

  protected override object GetInstance(Type service, string? key) => _container.GetInstance(service, key);

  protected override IEnumerable<object?> GetAllInstances(Type service) => _container.GetAllInstances(service);

  protected override void BuildUp(object instance) => _container.BuildUp(instance);

  protected override void OnStartup(object sender, StartupEventArgs e)
  {
    ActiproSoftware.Windows.Themes.ThemeManager.AreNativeThemesEnabled = true;
    ActiproSoftware.Windows.Themes.ThemeManager.CurrentTheme = "VisualStudio2022Light";
    AccentThemer.ApplyAccentTheme(AccentThemer.AccentType.Blue);

    _ = DisplayRootViewForAsync<IApplicationShell>();
  }

  private static void SetupTrace()
  {
    var traceSource = PresentationTraceSources.DataBindingSource;
    traceSource.Switch.Level = SourceLevels.Error;
    // Every data-binding error becomes an AppErrorEvent with no extra properties.
    _ = traceSource.Listeners.Add(new DelegateTraceListener(s => TelemetrySvc.Send(
      new AppErrorEvent(s, StringResources.GetString(-1029259074), Array.Empty<(string, string)>()))));

    if (Helper.IsDebug)
    {
      // In debug builds a second listener turns each binding error into a thrown exception.
      _ = traceSource.Listeners.Add(new DelegateTraceListener(s => throw new RuntimeBinderException(s)));
    }
  }
}
