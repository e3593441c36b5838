/*
 * Lists the engines that can be picked for one side of a conversion and keeps the chosen engine,
 * its description and the connection form in step. Setting ActiveEngine builds a fresh
 * description, and that change runs SelectEngine, which switches the connection control and
 * configures the model it shows. File detection, whether from a drop or an open dialog, ends by
 * setting ActiveEngine, so it goes through the same chain. Dropdown errors post context to a help
 * endpoint, and the reply may replace the message and expose a fix link.
 */
#nullable disable
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reactive.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows;
using DynamicData.Binding;
using FullConvert.ViewModels.Connections;
using Meta;
using Util;
using Util.Extensions;
using Helper = Util.Helper;
using static System.Windows.DataFormats;

namespace FullConvert.ViewModels;

public class EngineSelectionViewModel : NotifyingModel
{
	public EngineSelectionViewModel(IBrowserViewModel caller, bool isTarget)
	{
		Caller = caller;
		IsTarget = isTarget;
		IsSource = !isTarget;

		var side = ConnInfo.IsTargetToConnectionSide(isTarget);
		engines = BuildEngineDescriptions(side);
		// Engines returns this narrower list in place of the full one when this is the target side
		// of a project with replication.
		enginesReplicationTarget = engines
			.Where(x => !EngineTypeExtensions.ReplicationTargetExcludeEngines.Contains(x.Type))
			.ToArray();

		Connection = new ConnectionControlViewModel();

		// WhenValueChanged emits the current value on subscribe; Skip(1) drops it so construction
		// does not run SelectEngine for the initial None description.
		this.WhenValueChanged(x => x.ErrorMessage)
			.Skip(1)
			.Subscribe(x => HasErrorMessage = x.HasContent());

		this.WhenValueChanged(x => x.ActiveEngine)
			.Skip(1)
			.Subscribe(x => ActiveEngineDescription = new EngineDescription(x));

		this.WhenValueChanged(x => x.ActiveEngineDescription)
			.Skip(1)
			.Subscribe(_ => SelectEngine());

		// Restricted engines are offered only on the target side; the combined list is sorted by
		// display name.
		static EngineDescription[] BuildEngineDescriptions(ConnectionSide side)
		{
			var types = new List<EngineType>(AppState.GetSupportedEngines());

			if (side == ConnectionSide.Target)
				types.AddRange(AppState.GetRestrictedEngines());

			return types
				.Select(x => new EngineDescription(x))
				.OrderBy(x => x.Name)
				.ToArray();
		}
	}

	void OnPropertyChanged([CallerMemberName] string propertyName = null)
	{
		NotifyPropertyChanged(new PropertyChangedEventArgs(propertyName));
	}

	#region Properties

	public IBrowserViewModel Caller { get; }

	/// <summary>
	/// Engines depends on IsTarget, so its change is raised here too; ProjectType does the same.
	/// </summary>
	public bool IsTarget
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
			OnPropertyChanged(nameof(Engines));
		}
	}

	public bool IsSource
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
		}
	}

	public ReplicationProjectType ProjectType
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
			OnPropertyChanged(nameof(Engines));
		}
	}

	public bool HasActiveEngine
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
		}
	}
	
	public bool HasErrorMessage
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
		}
	}
	
	public EngineDescription ActiveEngineDescription
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
			OnPropertyChanged(nameof(EngineName));
		}
	} = new(EngineType.Unknown);

	public ConnectionControlViewModel Connection
	{
		get;
		set
		{
			if (Equals(field, value))
				return;
			field = value;
			OnPropertyChanged();
		}
	}

	/// <summary>
	/// Computed with no backing field; bindings learn of changes only through the IsTarget and
	/// ProjectType setters.
	/// </summary>
	public EngineDescription[] Engines
	{
		get
		{
			if (IsTarget && ProjectType.HasReplication())
				return enginesReplicationTarget;

			return engines;
		}
	}

	public EngineType ActiveEngine
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
		}
	}

	public string EngineName
	{
		// Yields null for EngineType.Unknown so the UI shows no name until a real engine is chosen.
		get => ActiveEngineDescription?.Type != EngineType.Unknown ? ActiveEngineDescription?.Name : null;
		set
		{
			if (string.Equals(EngineName, value, StringComparison.Ordinal))
				return;

			OnPropertyChanged();
		}
	}

	readonly EngineDescription[] engines;
	readonly EngineDescription[] enginesReplicationTarget;

	/// <summary>
	/// The engine instance is created only to read its data-warehouse and view-reading flags; None
	/// yields no instance and both flags fall back to false.
	/// </summary>
	void SelectEngine()
	{
		var engineType = ActiveEngineDescription.Type;
		var engine = engineType == EngineType.Unknown ? null : engineType.CreateEngine();

		IsDatabaseDisabled = false;
		IsDataWarehouseTarget = IsTarget && (engine?.IsDataWarehouse ?? false);
		
		// The connection control must switch engines first, because the model configured below is
		// the one it shows for the new engine.
		Connection?.SelectEngine(engineType);
		var info = Connection?.WhatToShow?.Model;
		
		if (info != null)
		{
			info.IsTarget = IsTarget;
			info.ShouldOfferToReadViews = engine?.CanReadViewsAsTables ?? false;
			info.DatabaseDropdownErrorCallback = OnDropDownErrorAsync;
			info.Prefill(engineType);

			// A stale error is cleared only when a connection model exists to show.
			ErrorMessage = string.Empty;
		}

		HasActiveEngine = engineType != EngineType.Unknown;
	}

	public bool IsDatabaseDisabled
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
		}
	}

	public bool IsDataWarehouseTarget
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
		}
	}
	
	/// <summary>
	/// The method is async void because it is handed over as a callback. It passes the
	/// application's connection string as the activation code, with the context "generic".
	/// </summary>
	async void OnDropDownErrorAsync(string errorMessage)
	{
		ErrorMessage = errorMessage;
		await ReachForHelpAsync(errorMessage, AppState.ConnectionString(), "generic");
	}

	#endregion
	
	public bool IsConnecting
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
		}
	}

	public string ErrorMessage
	{
		get;
		set
		{
			if (string.Equals(field, value, StringComparison.Ordinal))
				return;
			field = value;
			OnPropertyChanged();
		}
	}

	public bool HasFixAction
	{
		get;
		set
		{
			if (field == value)
				return;
			field = value;
			OnPropertyChanged();
		}
	}
	
	public string FixUrl
	{
		get;
		set
		{
			if (string.Equals(field, value, StringComparison.Ordinal))
				return;
			field = value;
			OnPropertyChanged();
			// The fix button's visibility follows from whether a URL is present, so clearing
			// FixUrl also hides it.
			HasFixAction = value.HasContent();
		}
	}

	public void FixMe()
	{
		Helper.Www(FixUrl);
	}

	public void ClearError()
	{
		ErrorMessage = null;
		FixUrl = null;
		HelpInfo = null;
	}

	public ConnectionHelpInfo HelpInfo
	{
		get;
		private set
		{
			if (Equals(field, value))
				return;
			field = value;
			OnPropertyChanged();
		}
	}

	/// <summary>
	/// Asks the engine-information service about the error. Only an answer with a link shows a fix
	/// link and swaps in the service's message; others keep the original message but still store
	/// the reply in HelpInfo.
	/// </summary>
	public async Task ReachForHelpAsync(string errorMessage, string activationCode, string context)
	{
		try
		{
			ErrorMessage = errorMessage;
			HasFixAction = false;
			
			// The engine-information service gets the bitness, the context, the engine's code and the
			// message, at its address with the activation code appended (EngineInfoLoader, which also
			// keeps the raw error as OriginalTechInfo).
			var response = await EngineInfoLoader.LoadEngineInfoAsync(ActiveEngine, errorMessage, activationCode, context);

			HelpInfo = response;

			// The service offers a fix when its answer carries a link (as ConnectionHelpViewModel's
			// HasFixUrl reads it).
			if (response.Url.HasContent())
			{
				HasFixAction = true;
				FixUrl = response.Url;
				ErrorMessage = response.Message;
			}
		}
		catch
		{
			// On any failure, an earlier HelpInfo is kept or an empty one is created, so
			// OriginalTechInfo always records the error.
			HelpInfo ??= new();
			HelpInfo.OriginalTechInfo = errorMessage;
		}
	}

	public async Task DetectDatabaseFromFilesDropAsync(DragEventArgs dragEventArgs)
	{
		try
		{
			if (dragEventArgs.Data.GetDataPresent(FileDrop, true))
			{
				// The as cast yields null for a payload that is not a string array;
				// DetectDatabaseFromFiles treats null like an empty list.
				string[] files = dragEventArgs.Data.GetData(FileDrop, true) as string[];
				await DetectDatabaseFromFiles(files);
			}
		}
		catch (Exception err)
		{
			ErrorMessage = $"Error: {err.Message}";
		}
	}
	
	public async Task OpenFilesForDetection()
	{
		try
		{
			string[] files = [];

			// Detection runs only when the dialog call returns true.
			if (AppHelpers.OpenFiles(ref files, "Select one or more files from the source database to detect database type|*.*"))
			{
				await DetectDatabaseFromFiles(files);
			}
		}
		catch (Exception err)
		{
			ErrorMessage = $"Error: {err.Message}";
		}
	}
	
	async Task DetectDatabaseFromFiles(string[] paths)
	{
		try
		{
			Caller.Waiting.Start("Detecting database type...");
			
			// The wait indicator stays up at least this long, even for empty input.
			await Task.Delay(500);

			if (paths?.Any() == true)
			{
				var response = await EngineDiscovery.DiscoverEnginesAsync(paths);

				await Caller.Waiting.ShowMessageAsync(response.Description);

				if (response.Success())
				{
					// The engine is set first so the form is switched and prefilled through the
					// change chain before the detected file path is assigned.
					ActiveEngine = response.Engine();
					Connection.Info = response.FilePath();
				}
			}
		}
		catch (Exception err)
		{
			ErrorMessage = $"Could not get database: {err.Message}";
		}
		finally
		{
			// Done runs on every path, so the wait indicator closes after empty input or a failure
			// too.
			Caller.Waiting.Done();
		}
	}
}
