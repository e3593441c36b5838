/*
 * Attached property that shows hint content over a text box, combo box or list while it is empty,
 * drawing the hint as an adorner on the control's adorner layer. Setting the property hooks event
 * handlers on the control, and each handler checks emptiness again and either adds a
 * ControlAdorner that wraps the hint or removes the existing ones. Text boxes and combo boxes also
 * react to keyboard focus, while other items controls are followed through their item generator
 * and their ItemsSource. A static dictionary maps each generator back to its control, because the
 * items-changed event reports the generator as sender.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;

namespace App.Controls
{
   public static class Watermark
    {
        public static readonly DependencyProperty WatermarkProperty = DependencyProperty.RegisterAttached(
            "b",
            typeof(object),
            typeof(Watermark),
            new FrameworkPropertyMetadata((object) null, OnWatermarkChanged));

        private static readonly Dictionary<object, ItemsControl> ItemsControlsByGenerator = new Dictionary<object, ItemsControl>();


        /// <summary>
        /// A TextBlock hint is restyled on every read with the ControlLightBrush resource as
        /// foreground, and under a text box it also takes the box's font size and padding and
        /// centres vertically, so the hint lines up with typed text; ShowWatermark reads through
        /// here, so each show applies this styling.
        /// </summary>
        public static object GetWatermark(DependencyObject d)
        {
            object currentWatermarkObject = d.GetValue(WatermarkProperty);

            if (currentWatermarkObject is TextBlock currentTextBlock)
            {
                currentTextBlock.SetResourceReference(
                    Control.ForegroundProperty,
                    "ControlLightBrush");

                if (d is TextBox textBox)
                {
                    currentTextBlock.FontSize = textBox.FontSize;
                    currentTextBlock.Padding = textBox.Padding;
                    currentTextBlock.VerticalAlignment = VerticalAlignment.Center;
                    currentTextBlock.Margin = new Thickness(0);
                }
            }

            return currentWatermarkObject;
        }

        public static void SetWatermark(DependencyObject d, object value)
        {
            d.SetValue(WatermarkProperty, value);
        }

        private static void OnWatermarkChanged(
            DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            // The cast throws if the property is attached to anything that is not a Control.
            Control control = (Control)d;
            // Loaded reuses the lost-focus handler, so a control that starts empty shows its hint
            // once it is in the visual tree and has an adorner layer.
            control.Loaded -= WatermarkControlLostFocus;
            control.Loaded += WatermarkControlLostFocus;

            if (d is ComboBox || d is TextBox)
            {
                // Watermarks should only be visible when the control has no keyboard focus or text.
                control.GotKeyboardFocus -= WatermarkControlGotFocus;
                control.GotKeyboardFocus += WatermarkControlGotFocus;
                control.LostKeyboardFocus -= WatermarkControlLostFocus;
                control.LostKeyboardFocus += WatermarkControlLostFocus;

                if (d is TextBox textBox)
                {
                    textBox.TextChanged -= WatermarkControlTextChanged;
                    textBox.TextChanged += WatermarkControlTextChanged;
                }

                if (d is ComboBox comboBox)
                {
                    comboBox.SelectionChanged -= WatermarkControlSelectionChanged;
                    comboBox.SelectionChanged += WatermarkControlSelectionChanged;
                }
            }

            // Combo boxes are ItemsControls but are driven by their text above, so they skip item
            // tracking.
            if (!(d is ItemsControl) || d is ComboBox)
                return;

            ItemsControl itemsControl = (ItemsControl)d;
            itemsControl.ItemContainerGenerator.ItemsChanged -= WatermarkItemsChanged;
            itemsControl.ItemContainerGenerator.ItemsChanged += WatermarkItemsChanged;
            // The indexer replaces an entry already present, so a second change of the watermark
            // on the same list is accepted here.
            ItemsControlsByGenerator[itemsControl.ItemContainerGenerator] = itemsControl;

            // since watermarks are tied to Data, 
            // rely on data to show / hide the watermarks 
            System.ComponentModel.DependencyPropertyDescriptor descriptor =
                System.ComponentModel.DependencyPropertyDescriptor.FromProperty(
                    ItemsControl.ItemsSourceProperty,
                    itemsControl.GetType());

            descriptor.RemoveValueChanged(itemsControl, WatermarkItemsSourceChanged);
            descriptor.AddValueChanged(itemsControl, WatermarkItemsSourceChanged);

            itemsControl.Loaded -= WatermarkItemsControlLoaded;
            itemsControl.Loaded += WatermarkItemsControlLoaded;
            itemsControl.Unloaded -= WatermarkItemsControlUnloaded;
            itemsControl.Unloaded += WatermarkItemsControlUnloaded;
        }

        static void WatermarkItemsControlLoaded(object sender, RoutedEventArgs e)
        {
            ItemsControl itemsControl = (ItemsControl)sender;
            ItemsControlsByGenerator[itemsControl.ItemContainerGenerator] = itemsControl;
            System.ComponentModel.DependencyPropertyDescriptor descriptor =
                System.ComponentModel.DependencyPropertyDescriptor.FromProperty(
                    ItemsControl.ItemsSourceProperty,
                    itemsControl.GetType());
            descriptor.RemoveValueChanged(itemsControl, WatermarkItemsSourceChanged);
            descriptor.AddValueChanged(itemsControl, WatermarkItemsSourceChanged);

            if (!ShouldShowTheWatermark(itemsControl))
                RemoveWatermark(itemsControl);
        }

        static void WatermarkItemsControlUnloaded(object sender, RoutedEventArgs e)
        {
            ItemsControl itemsControl = (ItemsControl)sender;
            ItemsControlsByGenerator.Remove(itemsControl.ItemContainerGenerator);
            System.ComponentModel.DependencyPropertyDescriptor.FromProperty(
                    ItemsControl.ItemsSourceProperty,
                    itemsControl.GetType())
                .RemoveValueChanged(itemsControl, WatermarkItemsSourceChanged);
        }

        static void WatermarkControlSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Control control = (Control)sender;
            if (ShouldShowTheWatermark(control))
            {
                ShowWatermark(control);
            }
            else
            {
                RemoveWatermark(control);
            }
        }

        static void WatermarkControlTextChanged(object sender, TextChangedEventArgs e)
        {
            Control control = (Control)sender;
            if (ShouldShowTheWatermark(control))
            {
                ShowWatermark(control);
            }
            else
            {
                RemoveWatermark(control);
            }
        }

        /// <summary>
        /// The hint is removed on focus only when the box is empty, since a box with text shows
        /// none.
        /// </summary>
        static void WatermarkControlGotFocus(object sender, RoutedEventArgs e)
        {
            Control control = (Control)sender;
            if (ShouldShowTheWatermark(control))
            {
                RemoveWatermark(control);
            }
        }

        /// <summary>
        /// Leaving focus shows the hint again only if the box is still empty.
        /// </summary>
        static void WatermarkControlLostFocus(object sender, RoutedEventArgs e)
        {
            Control control = (Control)sender;

            if (!ShouldShowTheWatermark(control))
                return;

            ShowWatermark(control);
        }

        /// <summary>
        /// A null ItemsSource always shows the hint without looking at Items, while a new source is
        /// first tested for items.
        /// </summary>
        static void WatermarkItemsSourceChanged(object sender, System.EventArgs b)
        {
            ItemsControl control = (ItemsControl)sender;

            if (control.ItemsSource != null)
            {
                if (ShouldShowTheWatermark(control))
                {
                    ShowWatermark(control);
                }
                else
                {
                    RemoveWatermark(control);
                }
                return;
            }

            ShowWatermark(control);
        }

        /// <summary>
        /// Events from generators not in the map are ignored.
        /// </summary>
        static void WatermarkItemsChanged(object sender, ItemsChangedEventArgs e)
        {
            if (!ItemsControlsByGenerator.TryGetValue(sender, out ItemsControl itemsControl))
                return;

            if (ShouldShowTheWatermark(itemsControl))
            {
                ShowWatermark(itemsControl);
            }
            else
            {
                RemoveWatermark(itemsControl);
            }
        }

        /// <summary>
        /// Only ControlAdorner instances are collapsed and removed, so other adorners on the
        /// element stay; with no layer or no adorners nothing happens.
        /// </summary>
        static void RemoveWatermark(UIElement element)
        {
            // Remove watermarks.
            AdornerLayer layer = AdornerLayer.GetAdornerLayer(element);

            if (layer == null)
                return;

            Adorner[] adorners = layer.GetAdorners(element);
            if (adorners == null)
            {
                return;
            }

            foreach (Adorner adorner in adorners)
            {
                if (adorner is ControlAdorner)
                {
                    adorner.Visibility = Visibility.Collapsed;
                    layer.Remove(adorner);
                }
            }
        }

        /// <summary>
        /// Nothing is added when no adorner layer is found above the control.
        /// </summary>
        static void ShowWatermark(Control control)
        {
            // Show watermark
            RemoveWatermark(control);
            AdornerLayer layer = AdornerLayer.GetAdornerLayer(control);
            layer?.Add(new ControlAdorner(control, GetWatermark(control)));
        }

        /// <summary>
        /// Emptiness means the exact empty string for combo boxes and text boxes and a zero item
        /// count for other items controls; any other control never shows a hint.
        /// </summary>
        static bool ShouldShowTheWatermark(Control control)
        {
            if (control is ComboBox comboBox)
            {
                return comboBox.Text == string.Empty;
            }

            if (control is TextBox textBox)
            {
                return textBox.Text == string.Empty;
            }

            return control is ItemsControl itemsControl && itemsControl.Items.Count == 0;
        }
    }
}
