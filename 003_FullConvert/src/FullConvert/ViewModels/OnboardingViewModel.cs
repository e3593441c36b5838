/*
 * Drives the first-run wizard: Rebuild decides which pages apply from the licence and trial state,
 * and the CurrentPage index then selects among them. A ReactiveUI subscription on CurrentPage
 * recomputes page visibility, the first and last flags, neighbouring titles and trial status
 * whenever the index changes, so navigation only has to move the index. Theme and accent choices
 * are read from the settings store once at construction, then written back and saved as soon as
 * they are picked. Finish saves again and hands control to the host's welcome screen.
 */
using System.Collections.Generic;
using System.Windows;
using System;

using Caliburn.Micro;
using Serilog;

using Util;

using System.Linq;
using System.Reactive.Linq;

using ReactiveUI;

namespace FullConvert.ViewModels
{
    public class OnboardingViewModel : NotifyingModel
    {
        /// <summary>
        /// Ordered pages in force after the last Rebuild; it is empty until Rebuild runs, and
        /// CurrentPage indexes into it.
        /// </summary>
        private readonly List<OnboardingPage> pages = new List<OnboardingPage>();

        public OnboardingViewModel(ActivationHost application)
        {
            // App is assigned first because Initialize reads the settings through it.
            App = application;
            Initialize();

            // WhenAnyValue emits the current value on subscription, so this runs once in the
            // constructor with CurrentPage 0 and an empty list: both pages collapse, IsFirstPage
            // is true and IsLastPage is false.
            this.WhenAnyValue(x => x.CurrentPage).Subscribe(ix =>
            {
                // Any index outside the list, including -1 and pages.Count, maps to no page, which
                // collapses both panels instead of throwing.
                OnboardingPage? page = (ix < 0 || ix >= pages.Count) ? null : pages[ix];

                WelcomePageVisibility = AppHelpers.ToVisibility(page == OnboardingPage.Welcome);
                TrialPageVisibility = AppHelpers.ToVisibility(page == OnboardingPage.Trial);

                IsFirstPage = ix == 0;
                // With two pages, index 1 sets IsLastPage. With an empty list the comparison is
                // against -1, so index -1 then counts as the last page.
                IsLastPage = ix == pages.Count - 1;

                // Neighbouring titles come back null at the ends, so with [Welcome, Trial] at
                // index 1 the previous title is the welcome title and the next is null.
                CurrentPageTitle = GetPageTitle(ix);
                PreviousPageTitle = GetPageTitle(ix - 1);
                NextPageTitle = GetPageTitle(ix + 1);

                // The trial values are sampled here on each page change, so they reflect the
                // licence state at the moment of navigation.
                IsLastDay = AppState.LicenseIssued().Date == DateTime.Today.Date;
                IsTrial = AppState.IsRunning();
                // TrialExpired needs both a running state and an outdated licence; an outdated
                // licence while AppState.IsRunning() is false leaves it false.
                TrialExpired = AppState.IsRunning() && AppState.IsLicenseOutdated();
            });
        }

        public ActivationHost App { get; }

        private void Initialize()
        {
            // Each flag is true only on an exact match, so a stored theme or accent that matches
            // none leaves every flag false. These flags are set only here; UseTheme and UseAccent
            // do not update them.
            IsDarkTheme = Settings.ConfigPathOrig == StringResources.GetString(-1029263748);
            IsLightTheme = Settings.ConfigPathOrig == StringResources.GetString(-1029263759);
            IsBlueAccent = Settings.ConfigPathMod == "Blue";
            IsGreenAccent = Settings.ConfigPathMod == "Green";
            IsOrangeAccent = Settings.ConfigPathMod == "Orange";
            IsPurpleAccent = Settings.ConfigPathMod == "Purple";
        }

        /// <summary>
        /// The same store that UseTheme and UseAccent reach directly through App.Settings.
        /// </summary>
        private AppSettingsStore Settings => App.Settings;

        private string? _ApplicationName;

        public string? ApplicationName
        {
            get { return _ApplicationName; }
            set
            {
                if (string.Equals(_ApplicationName, value, StringComparison.Ordinal) == false)
                {
                    _ApplicationName = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.ApplicationName);
                }
            }
        }

        private bool _IsTrial;

        public bool IsTrial
        {
            get { return _IsTrial; }
            set
            {
                if (_IsTrial != value)
                {
                    _IsTrial = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsTrial);
                }
            }
        }

        private bool _TrialExpired;

        public bool TrialExpired
        {
            get { return _TrialExpired; }
            set
            {
                if (_TrialExpired != value)
                {
                    _TrialExpired = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.TrialExpired);
                }
            }
        }

        private bool _IsLastDay;

        public bool IsLastDay
        {
            get { return _IsLastDay; }
            set
            {
                if (_IsLastDay != value)
                {
                    _IsLastDay = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsLastDay);
                }
            }
        }

        private int _DaysTillTrialEnds;

        public int DaysTillTrialEnds
        {
            get { return _DaysTillTrialEnds; }
            set
            {
                if (_DaysTillTrialEnds != value)
                {
                    _DaysTillTrialEnds = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.DaysTillTrialEnds);
                }
            }
        }

        private string? _DaysTillTrialEndsUnit;

        public string? DaysTillTrialEndsUnit
        {
            get { return _DaysTillTrialEndsUnit; }
            set
            {
                if (string.Equals(_DaysTillTrialEndsUnit, value, StringComparison.Ordinal) == false)
                {
                    _DaysTillTrialEndsUnit = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.DaysTillTrialEndsUnit);
                }
            }
        }

        /// <summary>
        /// Returns true when at least one page applies.
        /// </summary>
        public bool Rebuild()
        {

            // ApplicationName is refreshed from AppState.ProductVersion() on every rebuild.
            ApplicationName = AppState.ProductVersion();

            // Dropping to -1 before the rebuilt list gets index 0 forces the setter to see a
            // change, because it notifies only when the value differs. Without it, a rebuild while
            // already on page 0 would leave the visibilities and titles of the old list.
            CurrentPage = -1;
            pages.Clear();

            // Welcome is added before Trial whenever both apply, so the order of these checks, not
            // the enum values, sets the page order; no licence set and a running trial give
            // [Welcome, Trial].
            if (!AppSettingsStore.OptionsFileExists()) pages.Add(OnboardingPage.Welcome);

            if (AppState.IsRunning()) pages.Add(OnboardingPage.Trial);

            if (pages.Count > 0)
            {

                // Setting index 0 only after the list is complete makes the subscription run
                // against the new pages.
                CurrentPage = 0;
            }

            return pages.Count > 0;
        }

        private Visibility _WelcomePageVisibility = Visibility.Collapsed;

        public Visibility WelcomePageVisibility
        {
            get { return _WelcomePageVisibility; }
            set
            {
                if (_WelcomePageVisibility != value)
                {
                    _WelcomePageVisibility = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.WelcomePageVisibility);
                }
            }
        }

        private Visibility _TrialPageVisibility = Visibility.Collapsed;

        public Visibility TrialPageVisibility
        {
            get { return _TrialPageVisibility; }
            set
            {
                if (_TrialPageVisibility != value)
                {
                    _TrialPageVisibility = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.TrialPageVisibility);
                }
            }
        }

        private int _CurrentPage;

        public int CurrentPage
        {
            get { return _CurrentPage; }
            set
            {
                if (_CurrentPage != value)
                {
                    _CurrentPage = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.CurrentPage);
                }
            }
        }

        private bool _isFirstPage;

        public bool IsFirstPage
        {
            get { return _isFirstPage; }
            set
            {
                if (_isFirstPage != value)
                {
                    _isFirstPage = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsFirstPage);
                }
            }
        }

        private bool _isLastPage;

        public bool IsLastPage
        {
            get { return _isLastPage; }
            set
            {
                if (_isLastPage != value)
                {
                    _isLastPage = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsLastPage);
                }
            }
        }

        /// <summary>
        /// Neither step is clamped. Going before the first page or past the last leaves an index
        /// that the subscription maps to no page, with both the first and last flags false.
        /// </summary>
        public void PriorPage()
        {
            CurrentPage--;
        }

        public void NextPage()
        {
            CurrentPage++;
        }

        /// <summary>
        /// Saves the whole settings store, not only the choices made here, before passing control
        /// to the host.
        /// </summary>
        public void Finish()
        {
            Settings.Save();
            App.ShowWelcome();
        }

        /// <summary>
        /// While AppState.IsRunning() is true, this moves to pages.Count - 1, the last index,
        /// so the subscription shows the last page and sets IsLastPage; otherwise it finishes the
        /// wizard at once.
        /// </summary>
        public void SkipToTheLast()
        {
            if (AppState.IsRunning())
            {
                CurrentPage = pages.Count - 1;
                return;
            }

            Finish();
        }


        private string? _NextPageTitle;

        public string? NextPageTitle
        {
            get { return _NextPageTitle; }
            set
            {
                if (string.Equals(_NextPageTitle, value, StringComparison.Ordinal) == false)
                {
                    _NextPageTitle = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.NextPageTitle);
                }
            }
        }

        private string? _PreviousPageTitle;

        public string? PreviousPageTitle
        {
            get { return _PreviousPageTitle; }
            set
            {
                if (string.Equals(_PreviousPageTitle, value, StringComparison.Ordinal) == false)
                {
                    _PreviousPageTitle = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.PreviousPageTitle);
                }
            }
        }

        private string? _CurrentPageTitle;

        public string? CurrentPageTitle
        {
            get { return _CurrentPageTitle; }
            set
            {
                if (string.Equals(_CurrentPageTitle, value, StringComparison.Ordinal) == false)
                {
                    _CurrentPageTitle = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.CurrentPageTitle);
                }
            }
        }

        /// <summary>
        /// Only the welcome page has a title; the trial page and any out-of-range index give null.
        /// </summary>
        private string? GetPageTitle(int page)
        {
            if (pages.Count == 0 || page < 0 || page >= pages.Count) return null;

            switch (pages[page])
            {
                case OnboardingPage.Welcome: return StringResources.GetString(-1029271196);
                default: return null;
            }
        }

        private bool _isDarkTheme;

        public bool IsDarkTheme
        {
            get { return _isDarkTheme; }
            set
            {
                if (_isDarkTheme != value)
                {
                    _isDarkTheme = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsDarkTheme);
                }
            }
        }

        private bool _isLightTheme;

        public bool IsLightTheme
        {
            get { return _isLightTheme; }
            set
            {
                if (_isLightTheme != value)
                {
                    _isLightTheme = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsLightTheme);
                }
            }
        }

        private bool _isBlueAccent;

        public bool IsBlueAccent
        {
            get { return _isBlueAccent; }
            set
            {
                if (_isBlueAccent != value)
                {
                    _isBlueAccent = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsBlueAccent);
                }
            }
        }

        private bool _isGreenAccent;

        public bool IsGreenAccent
        {
            get { return _isGreenAccent; }
            set
            {
                if (_isGreenAccent != value)
                {
                    _isGreenAccent = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsGreenAccent);
                }
            }
        }

        private bool _isOrangeAccent;

        public bool IsOrangeAccent
        {
            get { return _isOrangeAccent; }
            set
            {
                if (_isOrangeAccent != value)
                {
                    _isOrangeAccent = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsOrangeAccent);
                }
            }
        }

        private bool _isPurpleAccent;

        public bool IsPurpleAccent
        {
            get { return _isPurpleAccent; }
            set
            {
                if (_isPurpleAccent != value)
                {
                    _isPurpleAccent = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.IsPurpleAccent);
                }
            }
        }

        public void GoDark()
        {
            UseTheme(true);
        }

        public void GoLight()
        {
            UseTheme(false);
        }

        public void UseBlueAccent()
        {
            UseAccent("Blue");
        }

        public void UseOrangeAccent()
        {
            UseAccent("Orange");
        }

        public void UseGreenAccent()
        {
            UseAccent("Green");
        }

        public void UsePurpleAccent()
        {
            UseAccent("Purple");
        }

        /// <summary>
        /// Save is called after every change rather than left for Finish.
        /// </summary>
        private void UseTheme(bool isDark)
        {
            if (isDark)
            {
                App.Settings.ConfigPathOrig = StringResources.GetString(-1029263748);
            }
            else
            {
                App.Settings.ConfigPathOrig = StringResources.GetString(-1029263759);
            }
            App.Settings.Save();
        }

        /// <summary>
        /// The accent names passed in are the same literals that Initialize compares against, so a
        /// new accent needs a matching name in both places.
        /// </summary>
        private void UseAccent(string color)
        {
            App.Settings.ConfigPathMod = color;
            App.Settings.Save();
        }

        public void BuyLicense()
        {
            UpdateHelper.OpenContactPage();
        }

        public void GoToActivation()
        {
            App.ShowCodeActivation(false);
        }

        private bool _fetchedLicense;

        public bool FetchedLicense
        {
            get { return _fetchedLicense; }
            set
            {
                if (_fetchedLicense != value)
                {
                    _fetchedLicense = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.FetchedLicense);
                }
            }
        }

        /// <summary>
        /// Compared against the nullable page in the subscription; a null page equals neither
        /// value.
        /// </summary>
        private enum OnboardingPage
        {
            Welcome = 0,
            Trial = 1,
        }
    }
}
