/*
 * Code-behind that loads a user control whose markup holds one path.
 */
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
