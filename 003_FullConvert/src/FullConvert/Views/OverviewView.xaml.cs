/*
 * Code-behind for the table overview list. It forwards toggle-button, hyperlink and menu clicks to
 * the view model's table and column selection methods, and keeps the table list's scroll position
 * when the view is unloaded and loaded again. On unload the offset and the project file name go
 * into static fields, so they outlive this instance. On load the offset is restored only if the
 * same project is still open. Selection calls are started without awaiting them.
 */
using App.Controls;
using FullConvert.ViewModels;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using Util.Extensions;

namespace FullConvert.Views;

public partial class OverviewView {
    /// <summary>
    /// Static, so one saved project and offset are shared by every OverviewView instance and
    /// replaced on each save.
    /// </summary>
    private static string? projectFileName = null;
    private static double tablesScrollOffset = 0;

    public OverviewView() {
        InitializeComponent();
        Loaded += OverviewView_Loaded;
        Unloaded += OverviewView_Unloaded;
    }

    private OverviewViewModel Model => (OverviewViewModel)DataContext;

    private void MapTable_Click(object sender, RoutedEventArgs e) {
        if (((IconToggleButton3)sender).DataContext is ProjectTableViewModel { } table) {
            // Only the clicked row's table is passed.
            Model.MultiTableSelection([table], null).RunAndForget();
        }
    }

    private void Hyperlink_OnClick(object sender, RoutedEventArgs e) {
        if (((Hyperlink)sender).DataContext is ProjectTableViewModel { } table) {
            // The second argument is the opposite of the row's current Selected value, so a
            // selected table is passed false.
            Model.MultiTableSelection([table], !table.Selected).RunAndForget();
        }
    }

    private void OverviewView_Loaded(object sender, RoutedEventArgs e) {
        SetTablesVerticalOffset();
    }

    private void OverviewView_Unloaded(object sender, RoutedEventArgs e) {
        // Without a project file name nothing is saved, and the earlier project's offset stays
        // stored.
        if (Model.ProjectFilename.HasContent()) {
            GetTablesVerticalOffset();
        }
    }

    private void GetTablesVerticalOffset() {
        projectFileName = Model.ProjectFilename;
        tablesScrollOffset = GetTablesScrollViewer()?.ContentVerticalOffset ?? 0;
    }

    private void SetTablesVerticalOffset() {
        if (projectFileName == Model.ProjectFilename && GetTablesScrollViewer() is { } scrollViewer) {
            // The list may now be shorter, so the offset is clamped and stored back: a saved 800
            // with a scrollable height of 500 restores 500.
            tablesScrollOffset = double.Min(tablesScrollOffset, scrollViewer.ScrollableHeight);
            scrollViewer.ScrollToVerticalOffset(tablesScrollOffset);
        }
    }

    private ScrollViewer? GetTablesScrollViewer() {
        // Expects the list's first visual child to be a Decorator wrapping the ScrollViewer;
        // otherwise it returns null, so saving stores 0 and restoring does nothing.
        return FindName(@"TablesList") is ItemsControl listbox
            && VisualTreeHelper.GetChild(listbox, 0) is Decorator decorator
                ? decorator.Child as ScrollViewer
                : null;
    }

    private void TableSelectionMenu_OnMouseEnter(object sender, System.Windows.Input.MouseEventArgs e) {
        ((MenuItem)sender).IsSubmenuOpen = true;
    }

    private void TableSelectionMenu_OnMouseLeave(object sender, System.Windows.Input.MouseEventArgs e) {
        ((MenuItem)sender).IsSubmenuOpen = false;
    }

    private void TableMenuItem_OnClick(object sender, RoutedEventArgs e) {
        // Chooses the action by the clicked control's Name; any other name does nothing.
        switch (((Control)sender).Name) {
            case @"TableSelectAll":
                Model.TablesSelectAll();
                break;
            case @"TableDeselectAll":
                Model.TablesDeselectAll();
                break;
            case @"TableToggleListed":
                Model.TablesListedToggleSelection();
                break;
            case @"TableDeselectInvalid":
                Model.TablesDeselectInvalid();
                break;
            case @"ColumnsSelectAll":
                Model.ColumnsSelectAll();
                break;
            case @"ColumnsDeselectInvalid":
                Model.ColumnsDeselectInvalid();
                break;
        }
    }
}
