/*
 * Connection settings control whose combo box fills its database list through the inherited view
 * model whenever the drop-down opens.
 */
namespace FullConvert.Views.Connections;

using System;
using System.Windows.Controls;
using FullConvert.ViewModels;

public partial class AdvantageConnectionControl : BaseConnectionControlView
{
    #region Constructors

    public AdvantageConnectionControl()
    {
        this.InitializeComponent();
    }

    #endregion

    #region Event handlers

    /// <summary>
    /// Runs on every opening, not only the first, so the databases are fetched again each time.
    /// </summary>
    private async void ComboBox_OnDropDownOpened(object sender, EventArgs e)
    {
        await this.Model.PopulateDatabasesAsync();
    }

    #endregion
}
