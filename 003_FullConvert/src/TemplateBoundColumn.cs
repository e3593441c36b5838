/*
 * Shows each cell of a DataGrid column through a DataTemplate: the cell hosts a ContentControl
 * whose content is bound to the column binding's path and rendered by the template set with
 * SetCellTemplate, and edit mode shows the same element.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

#nullable enable
public sealed class TemplateBoundColumn : DataGridBoundColumn
{
  private DataTemplate? cellTemplate;

  public DataTemplate? GetCellTemplate() => this.cellTemplate;

  public void SetCellTemplate(DataTemplate? template) => this.cellTemplate = template;

  protected override FrameworkElement GenerateElement(
    System.Windows.Controls.DataGridCell cell,
    object dataItem)
  {
    // Only the path is carried over; other settings of the column binding are not.
    Binding binding1 = new Binding(((Binding) this.Binding).Path.Path);
    ContentControl element = new ContentControl()
    {
      ContentTemplate = this.GetCellTemplate()
    };
    element.SetBinding(ContentControl.ContentProperty, (System.Windows.Data.BindingBase) binding1);
    return (FrameworkElement) element;
  }

  protected override FrameworkElement GenerateEditingElement(
    System.Windows.Controls.DataGridCell cell,
    object dataItem)
  {
    return this.GenerateElement(cell, dataItem);
  }
}
