/*
 * Turns the outcome of a finished conversion into values a summary screen binds to. Rebuild lets
 * the base class process the shared run data first. It then reads the project's auxiliary state to
 * derive the perfect-run flag, a readable copy time, and counts of tables copied in fast and slow
 * mode. The two counts feed their unit labels and a two-point chart series. Every property raises
 * PropertyChanged only when its value actually changes.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Util;
using Util.Extensions;


namespace FullConvert.ViewModels.Conversion
{
    public class ConversionReviewViewModel : BaseReviewViewModel
    {
        /// <summary>
        /// Starts empty and is replaced by a new list on each Rebuild rather than edited in place.
        /// </summary>
        private List<NamedValue> _loadSpeedChartSeries = [];
        private int _fastCopiedTables;
        private string _fastCopiedTablesUnit = string.Empty;
        private int _slowCopiedTables;
        private string _slowCopiedTablesUnit = string.Empty;
        private bool _isPerfect;
        private string _dataCopyTime = string.Empty;


        public ConversionReviewViewModel(ApplicationViewModel main) : base(main) { }

        public override void Rebuild(
            ReplicationProject projectIn,
            double elapsedSeconds,
            int maxWorkerCount,
            bool canceled,
            bool hasFatalError,
            ObjectItemsViewModel[] errors,
            ObjectItemsViewModel[] warnings)
        {
            // Runs first because the lines below read _project, HasFatalError and HasErrors as
            // they stand after this call.
            base.Rebuild(projectIn, elapsedSeconds, maxWorkerCount, canceled, hasFatalError, errors, warnings);

            var conversionInfo = _project.GetAuxiliaryState();

            // The run counts as perfect only when all three checks pass: not canceled, no fatal
            // error and no errors gives true, and any one of them failing gives false.
            IsPerfect = !canceled && !HasFatalError && !HasErrors;
            DataCopyTime = conversionInfo.DataCopyTime.Humanize(true);
            // Fast and slow split the results on IsSlowMode, so they always add up to the result
            // count; with 10 results of which 3 ran in slow mode, Fast is 7 and Slow is 3.
            FastCopiedTables = conversionInfo.GetConversionResults().Count(x => !x.IsSlowMode);
            // Set after the count, so the label is derived from the new value and not the previous
            // one.
            FastCopiedTablesUnit = FastCopiedTables.PluralizeUnit("Table");
            SlowCopiedTables = conversionInfo.GetConversionResults().Count(x => x.IsSlowMode);
            SlowCopiedTablesUnit = SlowCopiedTables.PluralizeUnit("Table");
            // A new list each time, so the reference check in the setter always sees a change and
            // the chart is notified; for the example above the series is Fast 7, Slow 3.
            LoadSpeedChartSeries =
            [
                new NamedValue("Fast", FastCopiedTables),
                new NamedValue("Slow", SlowCopiedTables)
            ];
        }


        public List<NamedValue> LoadSpeedChartSeries
        {
            get => _loadSpeedChartSeries;
            set
            {
                if (Equals(_loadSpeedChartSeries, value)) return;

                _loadSpeedChartSeries = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(LoadSpeedChartSeries)));
            }
        }
        public int FastCopiedTables
        {
            get => _fastCopiedTables;
            set
            {
                if (_fastCopiedTables == value) return;

                _fastCopiedTables = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(FastCopiedTables)));
            }
        }
        public string FastCopiedTablesUnit
        {
            get => _fastCopiedTablesUnit;
            set
            {
                if (string.Equals(_fastCopiedTablesUnit, value)) return;

                _fastCopiedTablesUnit = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(FastCopiedTablesUnit)));
            }
        }
        public int SlowCopiedTables
        {
            get => _slowCopiedTables;
            set
            {
                if (_slowCopiedTables == value) return;

                _slowCopiedTables = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(SlowCopiedTables)));
            }
        }
        public string SlowCopiedTablesUnit
        {
            get => _slowCopiedTablesUnit;
            set
            {
                if (string.Equals(_slowCopiedTablesUnit, value)) return;

                _slowCopiedTablesUnit = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(SlowCopiedTablesUnit)));
            }
        }
        public bool IsPerfect
        {
            get => _isPerfect;
            set
            {
                if (_isPerfect == value) return;

                _isPerfect = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(IsPerfect)));
            }
        }
        public string DataCopyTime
        {
            get => _dataCopyTime;
            set
            {
                if (string.Equals(_dataCopyTime, value)) return;

                _dataCopyTime = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(DataCopyTime)));
            }
        }
    }
}
