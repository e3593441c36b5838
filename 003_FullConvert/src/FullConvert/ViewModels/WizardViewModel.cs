/*
 * Base for multi-page wizards: it owns the ordered page list, the current page index and the
 * button flags the view binds to. NextPage commits the current page and moves on only when that
 * commit succeeds, while PriorPage steps back without validation. Both then run the new page's
 * handler and recompute which buttons show. Subclasses fill Pages and call Start before use.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Reactive.Linq;
using ReactiveUI;
using Util;

namespace FullConvert.ViewModels
{
    public class WizardViewModel : NotifyingModel
    {
        private bool buttonsEnabled;
        private int currentPageIndex;
        private bool onlyNextButton;
        private bool hasNextPage;
        private bool hasPriorPage;
        private string stepText;
        private string finishText = Strings.WizBdFinish;

        private string name;
        
        protected WizardViewModel(ActivationHost app)
        {
            Pages = new List<WizardPage>();
            this.App = app;

            // Update the step text and notify the page when we switch pages
            _ = this.WhenAnyValue(x => x.CurrentPageIndex).Skip(1).Subscribe(x =>
            {
                StepText = $"{Strings.WizBdStep} {CurrentPageIndex + 1} {Strings.WizBdOf} {Pages.Count}";
                CurrentPage.InvokePageHandler();
            });
        }

        protected new ActivationHost App { get; }

        /// <summary>
        /// Returns false and raises nothing when the default equality comparer finds the value
        /// unchanged; CallerMemberName makes each property notify under its own name.
        /// </summary>
        protected bool SetAndNotify<T>(ref T field, T value, [CallerMemberName] string propertyName = "")
        {
            if (EqualityComparer<T>.Default.Equals(field, value))
            {
                return false;
            }

            field = value;
            NotifyPropertyChanged(new PropertyChangedEventArgs(propertyName));
            return true;
        }

        /// <summary>
        /// Resets navigation to the first page with Next enabled and Back hidden, ready for a fresh
        /// run.
        /// </summary>
        protected void Start()
        {
            CurrentPageIndex = 0;
            Name = Strings.WizSetup;

            ButtonsEnabled = true;
            HasPriorPage = false;
            HasNextPage = true;
            OnlyNextButton = false;
        }

        public bool ButtonsEnabled
        {
            get => buttonsEnabled;
            set => SetAndNotify(ref buttonsEnabled, value);
        }

        protected List<WizardPage> Pages { get; }

        public int CurrentPageIndex
        {
            get => currentPageIndex;
            // Equal values return early without notifying; otherwise CurrentPage is announced too,
            // because it is derived from the index.
            set
            {
                if (currentPageIndex == value)
                {
                    return;
                }

                currentPageIndex = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(CurrentPage)));
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(CurrentPageIndex)));
            }
        }

        /// <summary>
        /// Throws ArgumentOutOfRangeException while Pages is empty or the index is out of range.
        /// </summary>
        public WizardPage CurrentPage => Pages[CurrentPageIndex];

        public bool OnlyNextButton
        {
            get => onlyNextButton;
            set => SetAndNotify(ref onlyNextButton, value);
        }

        public bool HasNextPage
        {
            get => hasNextPage;
            set => SetAndNotify(ref hasNextPage, value);
        }

        public bool HasPriorPage
        {
            get => hasPriorPage;
            set => SetAndNotify(ref hasPriorPage, value);
        }

        public string StepText
        {
            get => stepText;
            set => SetAndNotify(ref stepText, value);
        }

        public string FinishText
        {
            get => finishText;
            set => SetAndNotify(ref finishText, value);
        }

        public string Name
        {
            get => name;
            set => SetAndNotify(ref name, value);
        }

        /// <summary>
        /// A failed commit leaves index and buttons untouched. On the last page a successful commit
        /// keeps the index, but the handler and button flags still run again.
        /// </summary>
        public virtual async Task NextPage()
        {
            // Should a validation fail, stay on the page and show the user their error
            if ((await CurrentPage.CommitAndRunNextAsync()).Ok)
            {
                if (CurrentPageIndex < Pages.Count - 1)
                {
                    CurrentPageIndex++;
                }
                else
                {
                    CurrentPage.InvokePageHandler();
                }

                DetermineHasNextPrior();
            }
        }

        public void PriorPage()
        {
            if (CurrentPageIndex <= 0)
            {
                return;
            }

            CurrentPageIndex--;

            DetermineHasNextPrior();
        }

        /// <summary>
        /// With three pages and index 2, Back shows and Next hides; index 0 gives the opposite.
        /// </summary>
        protected void DetermineHasNextPrior()
        {
            OnlyNextButton = CurrentPage.OnlyNextButton;
            HasPriorPage = CurrentPageIndex > 0;
            HasNextPage = CurrentPageIndex < Pages.Count - 1;
        }

        /// <summary>
        /// Overridable so subclasses can run their own steps before returning to the overview.
        /// </summary>
        public virtual void Cancel()
        {
            App.ShowOverview();
        }
    }
}
