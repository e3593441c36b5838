/*
 * Label that holds two string dependency properties, a text and a value, for its template to show
 * as a labelled pair.
 */
using System.Windows;
using System.Windows.Controls;

namespace App.Controls
{
   public sealed class KeyValueLabel : Label
   {
      public KeyValueLabel()
      {
      }

      /// <summary>
      /// Both properties are plain stored strings with no default value and no change callbacks,
      /// and the getters cast, so they hold only strings or null.
      /// </summary>
      public static readonly DependencyProperty TextProperty =
         DependencyProperty.Register(
            "d", typeof(string), typeof(KeyValueLabel));

      public static readonly DependencyProperty ValueProperty =
         DependencyProperty.Register(
            "e", typeof(string), typeof(KeyValueLabel));

      public string Text
      {
         get { return (string)GetValue(TextProperty); }
         set { SetValue(TextProperty,value); }
      }

      public string Value
      {
         get { return (string)GetValue(ValueProperty); }
         set { SetValue(ValueProperty,value); }
      }
   }
}
