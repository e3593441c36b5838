/*
 * Code-behind for choosing a source database engine, either from a drop-down list or by dropping
 * files on an area that hands them to the view model for detection. The view model is passed to
 * the constructor and becomes the DataContext, which the Model property casts back.
 */
using System.Windows;
using System.Windows.Controls;
using FullConvert.ViewModels;

namespace FullConvert.Views;

public partial class EngineSelectionView : UserControl
{
    /// <summary>
    /// This constructor skips InitializeComponent and sets no DataContext: the view locator calls
    /// InitializeComponent and the binder sets the DataContext.
    /// </summary>
    public EngineSelectionView() { }

    public EngineSelectionView(EngineSelectionViewModel model)
    {
        InitializeComponent();
        DataContext = model;
    }

    public EngineSelectionViewModel Model => (EngineSelectionViewModel)DataContext;

    private void DropFilesAreaForDetection_OnPreviewDragOver(object sender, DragEventArgs e)
    {
        // The preview event is marked handled, and Move is offered whenever data is present, so
        // the area accepts any drag.
        e.Handled = true;
        e.Effects = e.Data != null ? DragDropEffects.Move : DragDropEffects.None;
    }

    private async void DropFilesAreaForDetection_OnPreviewDrop(object sender, DragEventArgs e)
    {
        e.Handled = true;
        await Model.DetectDatabaseFromFilesDropAsync(e);
    }

    private void EngineListBox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
    {
        // Nothing to do when the change only removed the selection.
        if (e.AddedItems.Count == 0)
        {
            return;
        }

        // Only the first added item is used: its engine type becomes the active engine, and the
        // combo box is set back to that item.
        var item = (EngineDescription)e.AddedItems[0];
        Model.ActiveEngine = item.Type;
        ((ComboBox)sender).SelectedItem = item;
    }

    private void EngineListBox_OnGotFocus(object sender, RoutedEventArgs e)
    {
        // The list opens whenever the box gains focus, so the user sees the choices without a
        // separate click.
        if (!EngineListBox.IsDropDownOpen)
        {
            EngineListBox.IsDropDownOpen = true;
        }
    }

    private void Hyperlink_OnClick(object sender, RoutedEventArgs e)
    {
        // Opens the trial form web page through the shared helper.
        Util.Helper.Www("https://eltareldata.com/trialform");
    }
}
