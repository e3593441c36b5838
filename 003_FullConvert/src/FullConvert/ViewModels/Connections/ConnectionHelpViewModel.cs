/*
 * Presents help for a failed connection, built from a ConnectionHelpInfo. Assigning that object,
 * through the constructor or later, copies its fields into bindable properties. An empty help
 * message is replaced by the raw technical text, which is then not shown a second time. The
 * methods open the fix link or the home page, or copy the message or technical text to the
 * clipboard.
 */
using System;
using Util.Extensions;

namespace FullConvert.ViewModels.Connections
{
    public class ConnectionHelpViewModel : NotifyingModel
    {
        private string message;

        public string Message
        {
            get => message;
            set
            {
                if (string.Equals(message, value, StringComparison.Ordinal))
                    return;
                message = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Message);
            }
        }

        private string url;

        public string Url
        {
            get => url;
            set
            {
                if (string.Equals(url, value, StringComparison.Ordinal))
                    return;
                url = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Url);
            }
        }

        private string originalTechInfo;

        public string OriginalTechInfo
        {
            get => originalTechInfo;
            set
            {
                if (string.Equals(originalTechInfo, value, StringComparison.Ordinal))
                    return;
                originalTechInfo = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.OriginalTechInfo);
            }
        }

        private bool hasFixUrl;

        public bool HasFixUrl
        {
            get => hasFixUrl;
            set
            {
                if (hasFixUrl == value)
                    return;
                hasFixUrl = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.HasFixUrl);
            }
        }

        private bool hasMessage;

        public bool HasMessage
        {
            get => hasMessage;
            set
            {
                if (hasMessage == value)
                    return;
                hasMessage = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.HasMessage);
            }
        }

        private bool techInfoVisible;

        public bool TechInfoVisible
        {
            get => techInfoVisible;
            set
            {
                if (techInfoVisible == value)
                    return;
                techInfoVisible = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.TechInfoVisible);
            }
        }

        /// <summary>
        /// Leaves every property empty or false until ConnectionHelpInfo is assigned.
        /// </summary>
        public ConnectionHelpViewModel()
        {
        }

        public ConnectionHelpViewModel(ConnectionHelpInfo connectionHelpInfo)
        {
            ConnectionHelpInfo = connectionHelpInfo;
        }

        private ConnectionHelpInfo connectionHelpInfo;

        public ConnectionHelpInfo ConnectionHelpInfo
        {
            get => connectionHelpInfo;
            set
            {
                if (Equals(connectionHelpInfo, value))
                    return;
                connectionHelpInfo = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.ConnectionHelpInfo);
                // The bindable properties are derived again on each real change; assigning the
                // same object again does nothing.
                RebuildViewModel();
            }
        }

        private void RebuildViewModel()
        {
            // A null assignment keeps the previously derived values.
            if (ConnectionHelpInfo is null)
                return;

            // For example, an empty Message, technical text "T" and an empty Url give Message "T",
            // with TechInfoVisible, HasMessage and HasFixUrl all false. The text then shows once,
            // as the message.
            TechInfoVisible = !string.IsNullOrWhiteSpace(ConnectionHelpInfo.Message);
            Message = ConnectionHelpInfo.Message.HasContent() ? ConnectionHelpInfo.Message : ConnectionHelpInfo.OriginalTechInfo;
            Url = ConnectionHelpInfo.Url;
            OriginalTechInfo = ConnectionHelpInfo.OriginalTechInfo;
            HasFixUrl = ConnectionHelpInfo.Url.HasContent();
            HasMessage = ConnectionHelpInfo.Message.HasContent();
        }

        /// <summary>
        /// Opens whatever Url holds, and Url is empty when HasFixUrl is false.
        /// </summary>
        public void GoToFixUrl() => Util.Helper.Www(Url);
        public void GoToSupportUrl() => UpdateHelper.OpenHomePage();

        public void CopyMessage()
        {
            // The check is needed because Clipboard.SetText throws on null, which is the state
            // before any help info is assigned.
            if(Message != null)
                System.Windows.Clipboard.SetText(Message);
        }
        public void CopyTechInfo()
        {
            if(OriginalTechInfo != null)
                System.Windows.Clipboard.SetText(OriginalTechInfo);
        }
    }
}
