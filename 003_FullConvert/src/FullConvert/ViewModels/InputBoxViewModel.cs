/*
 * Holds the state of a simple modal prompt: title, description, editable value, button captions
 * and which parts are shown. Each setter raises NotifyPropertyChanged only when the value really
 * changes. The view is handed in through ActiveView, and Ok closes it with a positive result,
 * leaving the entered text in Value.
 */
using System;


using FullConvert.Views;

namespace FullConvert.ViewModels
{
    public class InputBoxViewModel : NotifyingModel
    {
        private string? _CancelCaption;

        public string CancelCaption
        {
            get { return _CancelCaption; }
            set
            {
                // Ordinal comparison means a change of case alone, such as "ok" to "OK", still
                // counts as a change and notifies; equal strings or two nulls raise nothing.
                if (string.Equals(_CancelCaption, value, StringComparison.Ordinal) == false)
                {
                    _CancelCaption = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.CancelCaption);
                }
            }
        }

        private string? _OkCaption;

        public string OkCaption
        {
            get { return _OkCaption; }
            set
            {
                if (string.Equals(_OkCaption, value, StringComparison.Ordinal) == false)
                {
                    _OkCaption = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.OkCaption);
                }
            }
        }

        private bool _ShowCancel;

        public bool ShowCancel
        {
            get { return _ShowCancel; }
            set
            {
                if (_ShowCancel != value)
                {
                    _ShowCancel = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.ShowCancel);
                }
            }
        }

        private bool _ShowInput;

        public bool ShowInput
        {
            get { return _ShowInput; }
            set
            {
                if (_ShowInput != value)
                {
                    _ShowInput = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.ShowInput);
                }
            }
        }
        private string? _Title;

        public string? Title
        {
            get { return _Title; }
            set
            {
                if (string.Equals(_Title, value, StringComparison.Ordinal) == false)
                {
                    _Title = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.Title);
                }
            }
        }

        private string? _Description;

        public string? Description
        {
            get { return _Description; }
            set
            {
                if (string.Equals(_Description, value, StringComparison.Ordinal) == false)
                {
                    _Description = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.Description);
                }
            }
        }

        private string? _Value;

        public string? Value
        {
            get { return _Value; }
            set
            {
                if (string.Equals(_Value, value, StringComparison.Ordinal) == false)
                {
                    _Value = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.Value);
                }
            }
        }

        /// <summary>
        /// The view this model closes; it must be assigned before Ok is called.
        /// </summary>
        private InputBoxView? _activeView;

        public InputBoxView? ActiveView
        {
            get { return _activeView; }
            set
            {
                // object.Equals is used, so unless the view type overrides equality, only a
                // different instance counts as a change.
                if (Equals(_activeView, value) == false)
                {
                    _activeView = value;
                    NotifyPropertyChanged(PropertyChangedArgsCache.ActiveView);
                }
            }
        }

        /// <summary>
        /// The defaults show both buttons and the input field with plain captions. Any of them can
        /// be changed after construction, and each assignment here already goes through the
        /// notifying setters.
        /// </summary>
        public InputBoxViewModel()
        {
            ShowCancel = true;
            OkCaption = "OK";
            CancelCaption = "Cancel";
            ShowInput = true;
        }

        /// <summary>
        /// Requires ActiveView to be set: the null-forgiving operator only silences the compiler,
        /// so a null view throws NullReferenceException. DialogResult is assigned before Close, so
        /// the value is in place when the view shuts.
        /// </summary>
        public void Ok()
        {
            ActiveView!.DialogResult = true;
            ActiveView.Close();
        }
    }
}
