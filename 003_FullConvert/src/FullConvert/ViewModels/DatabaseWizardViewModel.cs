/*
 * Validates the current wizard page before moving on. On failure, an engine selection page shows
 * the error message. Otherwise the wizard advances unless it is already on the last page, then
 * previews that page and recomputes navigation.
 */
using FullConvert.ViewModels.Connections;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Threading;

namespace FullConvert.ViewModels;

public class DatabaseWizardViewModel : WizardViewModel
{
	protected DatabaseWizardViewModel(ActivationHost app) : base(app) { }

	/// <summary>
	/// Reads the DataContext on the UI dispatcher, so background code can call it; the result is
	/// null when the page holds another kind of view model.
	/// </summary>
	protected EngineSelectionViewModel CurrentEngineSelection
		=> Application.Current.Dispatcher.Invoke(() => CurrentPage.Control.DataContext as EngineSelectionViewModel);
	protected ConnectionControlViewModel CurrentConnectionControl
		=> Application.Current.Dispatcher.Invoke(() => CurrentPage.Control.DataContext as ConnectionControlViewModel);

	public override async Task NextPage()
	{
		var engineSelect = CurrentPage.Control.DataContext as EngineSelectionViewModel;
		var validation = await CurrentPage.CommitAndRunNextAsync();

		if (validation.Failed)
		{
			Application.Current.Dispatcher.Invoke(() =>
			{
				if (engineSelect is not null)
				{
					engineSelect.ErrorMessage = validation.ErrorMessage;
				}
			});
			return;
		}

		// On the last page the index stays put, but InvokePageHandler and DetermineHasNextPrior still run.
		if (CurrentPageIndex < Pages.Count - 1)
		{
			CurrentPageIndex += 1;
			if (engineSelect is not null)
			{
				engineSelect.HasFixAction = false;
			}
		}
		else
		{
			CurrentPage.InvokePageHandler();
		}
		DetermineHasNextPrior();
	}
}
