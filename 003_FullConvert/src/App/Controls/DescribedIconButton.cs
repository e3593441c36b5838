/*
 * Button that shows a font icon or drawing image with a caption and an optional description,
 * exposing each as a dependency property for its template. Setting the icon name fills IconText
 * with font-icon markup through a change callback, and setting Description keeps HasDescription in
 * step the same way. EndInit recomputes HasDescription once markup is applied and gives a solid
 * background from resources unless the button is transparent, which the constructor makes the
 * default.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace App.Controls
{
   public sealed class DescribedIconButton : Button
   {
      public DescribedIconButton()
      {
          // Set before markup is applied, so EndInit leaves the background alone unless markup
          // sets IsTransparent to false.
          IsTransparent = true;
      }

      public static readonly DependencyProperty IconTextProperty =
         DependencyProperty.Register(
            "iconText",
            typeof(string),
            typeof(DescribedIconButton)
         );

      private static readonly DependencyProperty IconProperty =
         DependencyProperty.Register(
            "awesomeIcon",
            typeof(string),
            typeof(DescribedIconButton),
            new PropertyMetadata(OnAwesomeIconChanged));

      public static readonly DependencyProperty ImageProperty =
           DependencyProperty.Register(
              "image",
              typeof(DrawingImage),
              typeof(DescribedIconButton)
           );

      public static readonly DependencyProperty IsTransparentProperty =
           DependencyProperty.Register(
              "isTransparent",
              typeof(bool),
              typeof(DescribedIconButton));

      public static readonly DependencyProperty TextProperty =
         DependencyProperty.Register(
            "d",
            typeof(string),
            typeof(DescribedIconButton)
         );

      public static readonly DependencyProperty DescriptionProperty =
         DependencyProperty.Register(
            "description",
            typeof(string),
            typeof(DescribedIconButton),
            new PropertyMetadata(OnDescriptionChanged));

      public static readonly DependencyProperty HasDescriptionProperty =
         DependencyProperty.Register(
            "hasDescription",
            typeof(bool),
            typeof(DescribedIconButton));

      /// <summary>
      /// FindResource throws if the brush key cannot be found in the resource lookup.
      /// </summary>
      public override void EndInit()
      {
         base.EndInit();

         HasDescription = Util.Extensions.StringExtensions.HasContent(Description);

         if (!IsTransparent)
            Background = (Brush)FindResource("MainWindowItemBackgroundBrushSolid");
      }

      public string AwesomeIcon
      {
         get { return GetValue(IconProperty) as string; }
         set
         {
            SetValue(IconProperty, value);

            // Trace for null: SetValue fires the callback, SetIcon stores IconText as the markup
            // for null, then this branch overwrites IconText with null.
            if(value == null)
            {
               IconText = null;
            }
            else
            {
               IconText = Util.FontAwesome.Xaml(value);
            }
         }
      }

      public string IconText
      {
         get { return GetValue(IconTextProperty) as string; }
         set { SetValue(IconTextProperty,value); }
      }

      static void OnAwesomeIconChanged(DependencyObject d,DependencyPropertyChangedEventArgs e)
      {
         SetIcon(d,(string)e.NewValue);
      }

      /// <summary>
      /// Storing the value IconProperty already holds raises no further change callback, so calling
      /// this from OnAwesomeIconChanged does not recurse.
      /// </summary>
      public static void SetIcon(DependencyObject d,string value)
      {
         d.SetValue(IconProperty,value);
         d.SetValue(IconTextProperty,Util.FontAwesome.Xaml(value));
      }

      public static string GetIcon(DependencyObject d)
      {
         return (string)d.GetValue(IconProperty);
      }

      public DrawingImage Image
      {
         get { return GetValue(ImageProperty) as DrawingImage; }
         set { SetValue(ImageProperty,value); }
      }

      public bool IsTransparent
      {
         get { return (bool)GetValue(IsTransparentProperty); }
         set { SetValue(IsTransparentProperty,value); }
      }

      public string Text
      {
         get { return GetValue(TextProperty) as string; }
         set { SetValue(TextProperty,value); }
      }

      public string Description
      {
         get { return GetValue(DescriptionProperty) as string; }
         set
         {
            SetValue(DescriptionProperty,value);
            // SetValue has already run the callback, which sets HasDescription by HasContent; this
            // line then sets it again by the same HasContent check, so both paths agree.
            HasDescription = Util.Extensions.StringExtensions.HasContent(value);
         }
      }

      public bool HasDescription
      {
         get { return (bool)GetValue(HasDescriptionProperty); }
         set { SetValue(HasDescriptionProperty,value); }
      }

      static void OnDescriptionChanged(
         DependencyObject d,
         DependencyPropertyChangedEventArgs e)
      {
         // Runs for every change, including bindings and styles that bypass the CLR setter, so
         // HasDescription follows Description whichever way it is set.
         d.SetValue(HasDescriptionProperty,
            Util.Extensions.StringExtensions.HasContent((string)d.GetValue(DescriptionProperty)));
      }
   }
}
