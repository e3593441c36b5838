/*
 * Code-behind that loads the four-path icon grid defined in markup.
 */
using System.Windows;
using System.Windows.Controls;

namespace App.Controls
{
    public sealed partial class IconView : UserControl
    {
        public IconView()
        {
            InitializeComponent();
        }
    }
}
