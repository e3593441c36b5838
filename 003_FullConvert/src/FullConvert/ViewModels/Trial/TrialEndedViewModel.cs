/*
 * Shows the trial-ended screen with an optional error message, whose presence is mirrored into
 * HasErrorMessage for the view, and offers routes to the purchase page or back to trial
 * activation.
 */
using ReactiveUI;
using System;
using Util.Extensions;

namespace FullConvert.ViewModels.Trial;

public class TrialEndedViewModel: ViewModelBase {
    public TrialEndedViewModel(ApplicationViewModel main) {
        App           =  main;
        // WhenAnyValue emits the current value on subscription, so HasErrorMessage is set from the
        // start and tracks every later change of Error.
        this.WhenAnyValue(_ => _.Error)
            .Subscribe(x => {
                           HasErrorMessage = x.HasContent();
                       });
    }
    public ApplicationViewModel App { get; }
    private string _error;

    public string Error {
        get => _error;
        set {
            if (string.Equals(_error, value)) return;
            _error = value;
            OnPropertyChanged();
        }
    }

    private bool _hasErrorMessage;

    public bool HasErrorMessage {
        get => _hasErrorMessage;
        set {
            if (_hasErrorMessage == value) return;
            _hasErrorMessage = value;
            OnPropertyChanged();
        }
    }
    public static void     GoToPurchase()    => UpdateHelper.OpenContactPage();
    public        void BackToTrialActivation() => App.ShowTrialActivation();
}
