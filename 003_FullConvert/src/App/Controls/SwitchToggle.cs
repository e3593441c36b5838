/*
 * A toggle switch that silences its initial checked events and, on first load, places its thumb
 * for the checked state.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Shapes;

namespace App.Controls
{
    public sealed class SwitchToggle : System.Windows.Controls.Primitives.ToggleButton
    {
        public SwitchToggle()
        {
            this.Checked += new RoutedEventHandler(OnChecked);
            this.Unchecked += new RoutedEventHandler(OnChecked);
            this.Loaded += new RoutedEventHandler(OnLoaded);
        }

        public void OnChecked(object sender, RoutedEventArgs e)
        {
            // Checked and Unchecked events raised by the initial IsChecked value before loading
            // are marked handled, so they stop bubbling.
            if (!this.IsLoaded)
            {
                e.Handled = true;
            }
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // Detaching first makes thumb placement run only once; the template must contain an
            // Ellipse named PART_Switch_Ellipse.
            this.Loaded -= new RoutedEventHandler(OnLoaded);

            if (this.IsChecked == true)
            {
                Ellipse switchEllipse = (Ellipse)this.Template.FindName("PART_Switch_Ellipse", this);
                switchEllipse.Margin = new Thickness(22, 2, 2, 2);
            }
        }
    }
}
