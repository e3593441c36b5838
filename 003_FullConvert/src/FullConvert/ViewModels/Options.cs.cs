/*
 * Turns an option model into a WPF form and exposes it through UiContent for a view to display.
 * Rebuild runs on the UI dispatcher and creates one group box per visible section and one
 * DockPanel row per visible option. A builder is chosen for each row by the option's runtime type.
 * Each builder adds a caption label and an editor, and most bind the editor to the option's Value
 * so edits go straight into the model. Password boxes are kept in sync by an event handler
 * instead. SaveAsync hands off to the action supplied at construction.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Documents;
using ActiproSoftware.Windows.Controls.Editors;
using App.Controls;
using App.Widgets;
using Util;
using Util.Extensions;
using Util.Options.Model;
using Util.Options.Options;
using Model = Util.Options.Model;
using Application = System.Windows.Application;
using Control = System.Windows.Controls.Control;
using HorizontalAlignment = System.Windows.HorizontalAlignment;
using TextBox = System.Windows.Controls.TextBox;

namespace FullConvert.ViewModels;

public class OptionsViewModel : NotifyingModel, IOptionsHost
{
    #region Fields

    /// <summary>
    /// Stays null when the constructor's second argument is omitted.
    /// </summary>
    private readonly System.Func<Task> saveAction;
    private UIElement uiContent;
    private const int W_MIN = 100;

    #endregion

    #region Constructors and Destructors

    /// <summary>
    /// The form is built before the constructor returns, so UiContent is ready at once when a WPF
    /// Application exists and stays null when none does.
    /// </summary>
    public OptionsViewModel(Model.Options options, System.Func<Task> saveAction = null)
    {
        Options = options;
        this.saveAction = saveAction;
        Rebuild();
    }

    #endregion

    #region Properties

    internal Model.Options Options { get; }

    public UIElement UiContent
    {
        get => this.uiContent;
        // DependencyObject compares by reference, so every Rebuild, which creates a new
        // StackPanel, raises exactly one change notification, while assigning the same element
        // again raises none.
        set
        {
            var value1 = value;
            if (Equals(this.uiContent, value1))
            {
                return;
            }

            this.uiContent = value1;
            NotifyPropertyChanged(PropertyChangedArgsCache.Value2);
        }
    }

    #endregion

    #region Public Methods and Operators

    /// <summary>
    /// Invoke is synchronous: a caller on a background thread waits until the form is built. The
    /// null-conditional calls make this a no-op when no Application is running.
    /// </summary>
    public void Rebuild() => Application.Current?.Dispatcher?.Invoke(RebuildContent);

    #endregion

    #region Methods

    private void RebuildContent()
    {
        // The MaxWidth of 600 caps the whole form, whatever the inner group boxes allow.
        var stackPanel = new StackPanel
        {
            MaxWidth = 600d
        };
        // Hidden sections produce no group box at all, not a collapsed one.
        foreach (var optSection in Options.Sections.Where(x => x.Visible))
        {
            var groupBox = BuildSectionControl(optSection);
            stackPanel.Children.Add(groupBox);
        }

        UiContent = stackPanel;
    }

    private static GroupBox BuildSectionControl(OptionsSection optSection)
    {
        var groupBox = new GroupBox
        {
            Header = optSection.Caption,
            Style = (Style) Application.Current.Resources["SubGroupBoxStyle"],
            MaxWidth = 5677d
        };
        var stackPanel = new StackPanel();
        // Only visible options get a row, so a section whose options are all hidden still shows
        // its caption with an empty body.
        foreach (var option in optSection.Options.Where(x => x.Visible)) AddOptionControl(option, stackPanel);

        groupBox.Content = stackPanel;
        return groupBox;
    }

    private static void AddOptionControl(Model.Option option, Panel panel)
    {
        // Each option owns one DockPanel row: by default a caption label docked left, then the
        // editor; the last child fills the remaining width.
        var dock = new DockPanel
        {
            Margin = new Thickness(0, 5, 0, 0)
        };

        // Captures the row and the option. It must run after the builder so the loop sees the
        // editor controls. The badge is added after the loop, so the badge itself is never
        // disabled.
        void AddBadge()
        {
            dock.ToolTip = $"{StringResources.GetString(-1029271552)}{option.BadgeType}{StringResources.GetString(-1029271464)}";
            if (!AppState.IsRunning())
                foreach (var control in dock.Children.OfType<UIElement>())
                    control.IsEnabled = false;

            dock.Children.Add(new BadgeButton(option.BadgeType));
        }


        // The first matching case wins, so for derived option types the order of these cases
        // decides which builder runs.
        switch (option)
        {
            case StringOption stringOption:
                BuildStringOption(stringOption, dock);
                break;
            case PasswordOption passwordOption:
                BuildPasswordOption(passwordOption, dock);
                break;
            case BoolOption boolOption:
                BuildBoolOption(boolOption, dock);
                break;
            case IntOption intOption:
                BuildIntOption(intOption, dock);
                break;
            case StringSelectOption stringSelectOption:
                BuildStringSelectOption(stringSelectOption, dock);
                break;
            case FileOption fileOption:
                BuildFileOption(fileOption, dock);
                break;
            case FolderOption folderOption:
                BuildFolderOption(folderOption, dock);
                break;
            case MemoOption memoOption:
                BuildMemoOption(memoOption, dock);
                break;
            case ButtonOption buttonOption:
                BuildButtonOption(buttonOption, dock);
                break;
            default:
                // EnumOption<T> instances match no case above. They go to the list builder both as
                // a StringSelectOption, used for the caption, and as the original option, used for
                // items and bindings. Any other type, or null, throws.
                if(option is not null && option.GetType().GetGenericTypeDefinition() == typeof(EnumOption<>))
                BuildStringSelectOption((StringSelectOption)(dynamic)option, dock, option);
                else
                throw new SwitchExpressionException(option);
                break;
        }


        // Example: with a Premium option while running, a badge is shown but the editors stay
        // enabled. When not running and not premium, a badge is shown and the editors are
        // disabled. When not running and premium, no badge is shown.
        if (option.BadgeType == BadgeType.Premium &&
            (AppState.IsRunning() || !AppState.IsPremium())) AddBadge();

        panel.Children.Add(dock);
    }

    /// <summary>
    /// Two-way, so edits write to option.Value, and model changes reach the control when the option
    /// raises change notifications.
    /// </summary>
    private static void SetBinding(FrameworkElement control, DependencyProperty property, Model.Option option)
    {
        control.SetBinding(property,
            new Binding("Value")
            {
                Source = option,
                Mode = BindingMode.TwoWay
            });
    }

    /// <summary>
    /// One-way, so the control follows later changes to option.Enabled. Builders that set IsEnabled
    /// in an initializer copy it only once, at build time.
    /// </summary>
    private static void SetBindingIsEnabled(FrameworkElement control, DependencyProperty property, Model.Option option)
    {
        control.SetBinding(property,
            new Binding("Enabled")
            {
                Source = option,
                Mode = BindingMode.OneWay
            });
    }

    private static void BuildButtonOption(Model.Option option, Panel panel)
    {
        void OnClick(object sender, RoutedEventArgs e)
        {
            // The option comes back through Tag because the handler is shared in shape and
            // receives only the sender.
            var btnOption = (ButtonOption)((IconButton)sender).Tag;
            if (btnOption.OnButtonClick is not null)
            {
                btnOption.OnButtonClick();
                return;
            }


            // With no callback set, clicking clears ValueString instead.
            btnOption.ValueString = null;
        }

        var button = new IconButton
        {
            Tag = option,
            AwesomeIcon = StringResources.GetString(-1029271047),
            Text = option.Caption,
            Margin = new Thickness(0, 0, 0, 0),
            HorizontalAlignment = HorizontalAlignment.Left
        };


        button.Click += OnClick;
        DockPanel.SetDock(button, Dock.Right);
        // An empty Label stands in for the caption so the button row keeps the same child order as
        // captioned rows.
        panel.Children.Add(new Label());
        panel.Children.Add(button);
    }

    private static void BuildFileOption(FileOption option, Panel panel)
    {
        void OnClick(object sender, RoutedEventArgs e)
        {
            var btn = (IconButton)sender;
            var opt = (FileOption)btn.Tag;
            var value = opt.Value;
            // The value is copied, passed by ref to the dialog helper, and written back only when
            // the helper returns true, so a cancelled dialog leaves the option unchanged.
            if (AppHelpers.OpenFile(ref value, opt.Filter)) opt.Value = value;
        }

        var tb = new TextBox { MinWidth = 300d, IsEnabled = option.Enabled };


        var btnFile = new IconButton
        {
            Tag = option,
            AwesomeIcon = StringResources.GetString(-1029271047),
            Margin = new Thickness(5, 0, 0, 0),
            IsEnabled = option.Enabled
        };

        btnFile.Click += OnClick;
        SetBinding(tb, TextBox.TextProperty, option);
        // The button docks right, and the text box, added last, fills the space between the
        // caption and the button.
        DockPanel.SetDock(btnFile, Dock.Right);
        panel.Children.Add(new Label
        {
            Content = option.Caption
        });
        panel.Children.Add(btnFile);
        panel.Children.Add(tb);
    }

    private static void BuildFolderOption(FolderOption option, Panel panel)
    {
        void OnClick(object sender, RoutedEventArgs e)
        {
            var btn = (IconButton)sender;
            var opt = (FolderOption)btn.Tag;
            var value = opt.Value;
            // Written back only when the helper returns true, as in the file picker above.
            if (AppHelpers.OpenFolder(ref value)) opt.Value = value;
        }

        var tb = new TextBox { MinWidth = 300d, IsEnabled = option.Enabled };


        var btnFolder = new IconButton
        {
            Tag = option,
            AwesomeIcon = StringResources.GetString(-1029271057),
            Margin = new Thickness(5, 0, 0, 0),
            HorizontalAlignment = HorizontalAlignment.Left,
            IsEnabled = option.Enabled
        };

        btnFolder.Click += OnClick;
        SetBinding(tb, TextBox.TextProperty, option);

        // Without a description no watermark is attached.
        if (option.Description is not null)
            Watermark.SetWatermark(tb, new TextBlock
            {
                Text = option.Description
            });

        panel.Children.Add(new Label
        {
            Content = option.Caption
        });
        // AdornerDecorator gives the text box its own adorner layer in which to draw the
        // watermark.
        panel.Children.Add(new AdornerDecorator { Child = tb });
        panel.Children.Add(btnFolder);
    }

    private static void BuildStringSelectOption(StringSelectOption option, Panel panel, Model.Option optionOriginal = null)
    {
        optionOriginal ??= option;

        var type = optionOriginal.GetType();

        // Enum options supply ready key/display pairs through ItemsEnum. Plain lists use each
        // string as both key and display: Items ["A","B"] become (A,A) and (B,B). With
        // SelectedValuePath "Key", the option's Value holds the key.
        KeyValuePair<string, string>[] kvpItems = type is { IsGenericType: true } && type.GetGenericTypeDefinition() ==
            typeof(EnumOption<>)
                     ? ((dynamic)optionOriginal).ItemsEnum
                     : option.Items.Select(x => new KeyValuePair<string, string>(x, x))
                     .ToArray();

        var cmbSelect = new ComboBox
        {
            ItemsSource = kvpItems,
            SelectedValuePath = "Key",
            DisplayMemberPath = "Value",
            MinWidth = 100d,
            HorizontalAlignment = HorizontalAlignment.Left,
            Tag = optionOriginal
        };
        // Both bindings target the original option, so for enum options the generic option's own
        // Value and Enabled are used, not the cast.
        SetBinding(cmbSelect, Selector.SelectedValueProperty, optionOriginal);
        SetBindingIsEnabled(cmbSelect, UIElement.IsEnabledProperty, optionOriginal);
        panel.Children.Add(new Label
        {
            Content = option.Caption
        });
        panel.Children.Add(cmbSelect);
    }

    private static void BuildIntOption(IntOption option, Panel panel)
    {
        var ed = new Int32EditBox
        {
            Tag = option,
            MinWidth = 100d,
            HorizontalAlignment = HorizontalAlignment.Left,
            IsEnabled = option.Enabled,
            Minimum = option.Min ?? int.MinValue,
            Maximum = option.Max ?? int.MaxValue
        };
        SetBinding(ed, Int32EditBox.ValueProperty, option);
        panel.Children.Add(new Label
        {
            Content = option.Caption
        });
        panel.Children.Add(ed);
    }

    private static void BuildBoolOption(BoolOption option, Panel panel)
    {
        var chk = new CheckBox
        {
            Tag = option,
            Content = option.Caption
        };
        SetBinding(chk, ToggleButton.IsCheckedProperty, option);
        SetBindingIsEnabled(chk, UIElement.IsEnabledProperty, option);
        // An empty Label keeps the caption slot, because the check box shows the caption as its
        // own content.
        panel.Children.Add(new Label());
        panel.Children.Add(chk);
    }

    private static void BuildStringOption(StringOption option, Panel panel)
    {
        var tb = new TextBox
        {
            Tag = option,
            MinWidth = 100d,
            HorizontalAlignment = HorizontalAlignment.Left,
            IsEnabled = option.Enabled
        };
        SetBinding(tb, TextBox.TextProperty, option);
        panel.Children.Add(new Label
        {
            Content = option.Caption
        });
        panel.Children.Add(tb);
    }

    private static void BuildMemoOption(MemoOption option, Panel panel)
    {
        var tb = new TextBox
        {
            Tag = option,
            MinWidth = 400d,
            MinHeight = 100d,
            TextWrapping = TextWrapping.Wrap,
            AcceptsReturn = true,
            IsEnabled = option.Enabled
        };
        SetBinding(tb, TextBox.TextProperty, option);
        panel.Children.Add(new Label
        {
            Content = option.Caption
        });
        panel.Children.Add(tb);
    }

    private static void BuildPasswordOption(PasswordOption option, Panel panel)
    {
        var pb = new PasswordBox
        {
            Tag = option,
            Password = option.Value,
            MinWidth = 100d,
            HorizontalAlignment = HorizontalAlignment.Left,
            IsEnabled = option.Enabled
        };
        // Pushes every keystroke back into option.Value, the reverse half of the sync.
        pb.PasswordChanged += OnPasswordChanged;
        panel.Children.Add(new Label
        {
            Content = option.Caption
        });
        panel.Children.Add(pb);
    }

    /// <summary>
    /// Passes the action given at construction, which may be null, to HandleNull and returns its
    /// result.
    /// </summary>
    public ValueTask SaveAsync() => saveAction.HandleNull();

    #endregion

    internal static void OnPasswordChanged(object sender, System.EventArgs e)
    {
        // Relies on Tag being set to the PasswordOption when the box was built.
        var pb = (PasswordBox)sender;
        ((PasswordOption)pb.Tag).Value = pb.Password;
    }
}
