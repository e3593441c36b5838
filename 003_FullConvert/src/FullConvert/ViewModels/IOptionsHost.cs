/*
 * A settings form that SavingViewModel shows and saves: Rebuild lays the form out again, UiContent
 * is the form, SaveAsync stores what the user chose. OptionsViewModel is the one that the program
 * builds.
 */
using System.Windows;

namespace FullConvert.ViewModels;

public interface IOptionsHost
{
    UIElement UiContent { get; }

    void Rebuild();

    ValueTask SaveAsync();
}
