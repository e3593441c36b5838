using System;
using System.Threading.Tasks;
using System.Windows;
using Util;
using Util.Extensions;

namespace FullConvert.ViewModels
{
    public class SavingViewModel : NotifyingModel
    {
        private readonly ActivationHost application;
        private readonly IOptionsHost saveable;

        public SavingViewModel(ActivationHost application, string title, IOptionsHost saveable, string documentationLink = null)
        {
            this.application = application;
            this.saveable = saveable;
            this.Title = title;
            this.DocumentationLink = documentationLink;

            // Rebuild runs before UiContent is read, so the dialog shows the content as it stands
            // after the rebuild.
            saveable.Rebuild();
            OptionsContent = saveable.UiContent;
        }

        private string documentationLink;
        public string DocumentationLink
        {
            get => documentationLink;
            set
            {
                if (string.Equals(documentationLink, value, StringComparison.Ordinal))
                {
                    return;
                }

                documentationLink = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.DocumentationLink);
            }
        }

        public void WebDocumentation()
        {
            // With no link, this does nothing.
            if (DocumentationLink.HasContent())
            {
                Helper.Www(DocumentationLink);
            }
        }

        private UIElement optionsContent;
        public UIElement OptionsContent
        {
            get => optionsContent;
            set
            {
                if (Equals(optionsContent, value))
                {
                    return;
                }

                optionsContent = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.OptionsContent);
            }
        }

        private string title;
        public string Title
        {
            get => title;
            set
            {
                if (string.Equals(title, value, StringComparison.Ordinal))
                {
                    return;
                }
                title = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Title);
            }
        }

        public async Task Save()
        {
            // Back runs only after saving completes; if the save throws, the exception leaves Save
            // here and Back is not called.
            await this.SaveOnly();

            application.Back();
        }

        /// <summary>
        /// Returns the host's ValueTask directly, and callers should await it only once.
        /// </summary>
        public ValueTask SaveOnly()
        {
            return this.saveable.SaveAsync();
        }
    }
}
