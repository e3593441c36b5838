/*
 * Holds the state a general dialog binds to: OK and Cancel captions, a title, a description and a
 * UserControl shown as the body. Each setter stores its value and raises PropertyChanged only when
 * the value actually changes, so bindings refresh once per edit. ActiveView must be assigned the
 * open view before Ok runs, because Ok acts directly on that view.
 */
using System.ComponentModel;
using System.Windows.Controls;
using FullConvert.Views;


namespace FullConvert.ViewModels
{
    public class ContentDialogViewModel : NotifyingModel
    {
        private string _cancelCaption;
        private string _okCaption;
        private UserControl _content;
        private string _title;
        private string _description;
        private ContentDialogView _activeView;


        /// <summary>
        /// Captions start as OK and Cancel, so a dialog that never sets them still shows usable
        /// buttons; callers may overwrite either afterwards.
        /// </summary>
        public ContentDialogViewModel()
        {
            OkCaption = "OK";
            CancelCaption = "Cancel";
        }


        public string CancelCaption
        {
            get => _cancelCaption;
            set
            {
                // string.Equals is an ordinal comparison that treats two nulls as equal, so
                // assigning the same caption again raises no event.
                if (string.Equals(_cancelCaption, value)) return;

                _cancelCaption = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(CancelCaption)));
            }
        }
        public string OkCaption
        {
            get => _okCaption;
            set
            {
                if (string.Equals(_okCaption, value)) return;

                _okCaption = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(OkCaption)));
            }
        }
        public UserControl Content
        {
            get => _content;
            set
            {
                if (Equals(_content, value)) return;

                _content = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(Content)));
            }
        }
        public string Title
        {
            get => _title;
            set
            {
                if (string.Equals(_title, value)) return;

                _title = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(Title)));
            }
        }
        public string Description
        {
            get => _description;
            set
            {
                if (string.Equals(_description, value)) return;

                _description = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(Description)));
            }
        }
        public ContentDialogView ActiveView
        {
            get => _activeView;
            set
            {
                if (Equals(_activeView, value)) return;

                _activeView = value;
                NotifyPropertyChanged(new PropertyChangedEventArgs(nameof(ActiveView)));
            }
        }
        /// <summary>
        /// Sets DialogResult to true before closing, so the code waiting on the view reads an
        /// accepted result once the view has closed.
        /// </summary>
        public void Ok()
        {
            ActiveView.DialogResult = true;
            ActiveView.Close();
        }
    }
}
