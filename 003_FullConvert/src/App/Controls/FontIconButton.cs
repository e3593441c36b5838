/*
 * Button that carries a font-icon name, caption, description and text-decoration string as
 * dependency properties, turning the icon name into font-icon markup stored in IconText for its
 * template.
 */
using System.Windows;
using System.Windows.Controls;

namespace App.Controls
{
   public sealed class FontIconButton : Button
   {
      public FontIconButton()
      {
      }

      public static readonly DependencyProperty IconTextProperty =
         DependencyProperty.Register(
            "iconText",
            typeof(string),
            typeof(FontIconButton)
         );

      public static readonly DependencyProperty AwesomeIconProperty =
         DependencyProperty.Register(
            "awesomeIcon",
            typeof(string),
            typeof(FontIconButton),
            new PropertyMetadata(OnAwesomeIconChanged));

      public static readonly DependencyProperty TextProperty =
         DependencyProperty.Register(
            "d",
            typeof(string),
            typeof(FontIconButton)
         );

      public static readonly DependencyProperty DescriptionProperty =
         DependencyProperty.Register(
            "description",
            typeof(string),
            typeof(FontIconButton));

      /// <summary>
      /// Stored as a plain string that defaults to none, not as a WPF text decoration collection.
      /// </summary>
      public static readonly DependencyProperty TextDecorationsProperty =
         DependencyProperty.Register(
            "i",
            typeof(string),
            typeof(FontIconButton),
            new PropertyMetadata("none"));

      public string AwesomeIcon
      {
         get { return GetValue(AwesomeIconProperty) as string; }
         set
         {
            SetValue(AwesomeIconProperty,value);

            // The change callback has already converted the value into IconText, so this repeats
            // the conversion; unlike DescribedIconButton, a null name is also passed to
            // FontAwesome.Xaml here.
            IconText = Util.FontAwesome.Xaml(value);
         }
      }

      public string IconText
      {
         get { return GetValue(IconTextProperty) as string; }
         set { SetValue(IconTextProperty,value); }
      }

      public string Text
      {
         get { return GetValue(TextProperty) as string; }
         set { SetValue(TextProperty,value); }
      }

      public string Description
      {
         get { return GetValue(DescriptionProperty) as string; }
         set { SetValue(DescriptionProperty,value); }
      }

      public string TextDecorations
      {
         get { return GetValue(TextDecorationsProperty) as string; }
         set { SetValue(TextDecorationsProperty,value); }
      }

      /// <summary>
      /// Runs for every change of AwesomeIconProperty, including bindings and styles that bypass
      /// the CLR setter, so IconText stays in step.
      /// </summary>
      static void OnAwesomeIconChanged(DependencyObject d,DependencyPropertyChangedEventArgs e)
      {
         d.SetValue(IconTextProperty,Util.FontAwesome.Xaml((string)e.NewValue));
      }

      public static void SetIcon(DependencyObject d,string value)
      {
         // Storing the value the property already holds raises no new change notification, so the
         // callback does not loop.
         d.SetValue(AwesomeIconProperty,value);

         d.SetValue(IconTextProperty,Util.FontAwesome.Xaml(value));
      }
   }
}
