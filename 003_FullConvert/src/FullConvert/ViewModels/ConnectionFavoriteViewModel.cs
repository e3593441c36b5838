/*
 * Backs one entry of a connection panel's favourites menu, and the entry's Type decides what
 * running its command does. An Item entry loads the saved connection whose name it carries. Save
 * and Remove entries ask for a name and then store or delete the connection the owning control
 * currently shows. After a Save or Remove, the owning IConnectionControl is asked to rebuild its
 * favourites list, and that rebuild replaces these entry objects.
 */
using Meta;
using System;
using System.Windows.Input;

namespace FullConvert.ViewModels
{
    public class ConnectionFavoriteViewModel : NotifyingModel
    {
        private readonly IConnectionControl connControl;

        public ConnectionFavoriteViewModel(string name, IConnectionControl control)
        {
            Name = name;
            Type = ConnectionFavoriteMenuItemType.Item;
            connControl = control;
        }

        /// <summary>
        /// Read through the owning control on every use, so Save and Remove act on the connection
        /// shown when the entry is clicked, not when the entry was built.
        /// </summary>
        private ConnInfo info => connControl.Info;

        private ConnectionFavoriteMenuItemType type;

        public ConnectionFavoriteMenuItemType Type
        {
            get => type;

            set
            {
                if (type == value)
                    return;
                type = value;
                // Command is announced as well, so bindings re-read it when the entry's role
                // changes; the handler reads Type only when it runs.
                NotifyPropertyChanged(PropertyChangedArgsCache.Command);
                NotifyPropertyChanged(PropertyChangedArgsCache.Type);
            }
        }

        private string name;

        public string Name
        {
            get => name;

            set
            {
                if (string.Equals(name, value, StringComparison.Ordinal))
                    return;
                name = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Command);
                NotifyPropertyChanged(PropertyChangedArgsCache.Name);
            }
        }

        private ICommand command;

        /// <summary>
        /// Created on first access and reused after that; it reports itself executable at all
        /// times.
        /// </summary>
        public ICommand Command => command ?? (command = new CommandHandler(CommandMethod, true));

        private string iconKind;

        public void CommandMethod()
        {
            // Invalid entries, such as the Saved header that ReloadFavorites appends, match no
            // case and do nothing.
            switch (Type)
            {
                case ConnectionFavoriteMenuItemType.Item:
                    // The lookup key is the current engine type plus this entry's Name, so the
                    // same name saved under another engine is not found.
                    connControl.Load(ConnectionStore.GetConnection(info.Type, Name));
                    break;
                case ConnectionFavoriteMenuItemType.Save:
                {
                    string favName = string.Empty;

                    // A cancelled dialog or a name made only of spaces saves nothing. An accepted
                    // name is stored as typed, so " a " keeps its spaces.
                    if (AppHelpers.ShowInputBox("Save Favorite?", "Enter Favorite Name", ref favName) &&
                        favName.Trim() != string.Empty)
                    {
                        ConnectionStore.Save(favName, info);
                        connControl.ReloadFavorites(info.Type);
                    }
                    break;
                }
                case ConnectionFavoriteMenuItemType.Remove:
                {
                    string favName = string.Empty;

                    // The same name rules as Save apply; the name removed is the one typed, not
                    // this entry's Name.
                    if (AppHelpers.ShowInputBox("Remove Favorite?", "Enter Favorite Name for Removal", ref favName) &&
                        favName.Trim() != string.Empty)
                    {
                        ConnectionStore.RemoveConnection(info.Type, favName);
                        connControl.ReloadFavorites(info.Type);
                    }
                    break;
                }
            }
        }

        public string Icon
        {
            get => iconKind;
            set
            {
                if (string.Equals(iconKind, value, StringComparison.Ordinal))
                    return;
                iconKind = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Icon);
            }
        }


        /// <summary>
        /// Wraps a parameterless action: the command parameter is ignored, and CanExecute returns
        /// the flag fixed at construction.
        /// </summary>
        public class CommandHandler : ICommand
        {
            private readonly Action action;
            private readonly bool canExecute;
            public CommandHandler(Action actionIn, bool canExecuteIn)
            {
                this.action = actionIn;
                this.canExecute = canExecuteIn;
            }

            public bool CanExecute(object parameter) => canExecute;
            public event EventHandler CanExecuteChanged;
            public void Execute(object parameter) => action();
        }
    }
}
