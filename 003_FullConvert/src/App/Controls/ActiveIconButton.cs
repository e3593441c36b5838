/*
 * Button that holds an icon name, a caption and an active flag as dependency properties, and turns
 * the icon name into font-icon markup on request.
 */
using System.Windows;
using System.Windows.Controls;

namespace App.Controls
{
   public sealed class ActiveIconButton : Button
   {
      public ActiveIconButton()
      {}

      public static readonly DependencyProperty IsActiveProperty =
         DependencyProperty.Register(
            "j",typeof(bool),typeof(ActiveIconButton));

      public static readonly DependencyProperty IconProperty =
         DependencyProperty.Register(
            "k",typeof(string),typeof(ActiveIconButton));

      public static readonly DependencyProperty TextProperty =
         DependencyProperty.Register(
            "d",typeof(string),typeof(ActiveIconButton));

      public string Icon
      {
         get { return GetValue(IconProperty) as string; }
         set { SetValue(IconProperty,value); }
      }

      public bool IsActive
      {
         // Anything stored that is not a boolean reads as false instead of throwing.
         get { return ((GetValue(IsActiveProperty) is bool) && (bool)GetValue(IsActiveProperty)); }
         set { SetValue(IsActiveProperty,value); }
      }

      public string Text
      {
         get { return GetValue(TextProperty) as string; }
         set { SetValue(TextProperty,value); }
      }

      /// <summary>
      /// The markup is built anew from the current Icon on each call, so nothing goes stale when
      /// Icon changes.
      /// </summary>
      public string GetIconMarkup() => Util.FontAwesome.Xaml(Icon);
   }
}
