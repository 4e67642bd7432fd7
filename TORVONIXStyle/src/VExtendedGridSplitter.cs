/*
 * Column splitter whose template is built in code: a border holding a single button whose content
 * is bound to CollapseButtonString. A click on that button is passed on as
 * CollapseButtonClickEvent, with the splitter as sender, while dragging the strip still resizes
 * the neighbouring columns.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Media;

namespace TORVONIXStyle
{
    /// <summary>
    /// Handlers receive only the splitter as sender, with no event arguments.
    /// </summary>
    public delegate void CollapseButtonClickEventHandler(object sender);

    /// <summary>
    /// Vertical grid splitter with a button in its middle; the button shows CollapseButtonString in
    /// the Marlett font ("3" and "4" are the left and right arrows) and raises CollapseButtonClickEvent.
    /// </summary>
    public class VExtendedGridSplitter : GridSplitter
    {
        /// <summary>
        /// Defaults to "3", so a new splitter shows that glyph until the owner changes it.
        /// </summary>
        public static readonly DependencyProperty CollapseButtonStringProperty = DependencyProperty.Register("CollapseButtonString", typeof(string), typeof(VExtendedGridSplitter), new PropertyMetadata("3"));

        public event CollapseButtonClickEventHandler CollapseButtonClickEvent;

        public VExtendedGridSplitter()
        {
            // Ten pixels wide and resizing columns, so the strip moves the boundary between the
            // columns on either side of it.
            Width = 10;
            ResizeDirection = GridResizeDirection.Columns;
            HorizontalAlignment = HorizontalAlignment.Stretch;
            VerticalAlignment = VerticalAlignment.Stretch;

            FrameworkElementFactory button = new FrameworkElementFactory(typeof(Button));
            button.SetValue(VerticalAlignmentProperty, VerticalAlignment.Center);
            button.SetValue(Control.FontFamilyProperty, new FontFamily("Marlett"));
            // TemplatedParent points at this splitter, so setting CollapseButtonString updates the
            // button text at once.
            button.SetBinding(ContentControl.ContentProperty, new Binding("CollapseButtonString") { RelativeSource = RelativeSource.TemplatedParent });
            // The ?. check means a click with no subscriber does nothing; the sender passed on is
            // the splitter, not the button.
            button.AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler((s, e) => CollapseButtonClickEvent?.Invoke(this)));
            FrameworkElementFactory border = new FrameworkElementFactory(typeof(Border));
            border.SetValue(Border.BackgroundProperty, SystemColors.ControlBrush);
            border.AppendChild(button);
            // Replacing the template drops GridSplitter's default look; dragging is still handled
            // by the base class.
            Template = new ControlTemplate(typeof(VExtendedGridSplitter)) { VisualTree = border };
        }

        public string CollapseButtonString
        {
            get { return (string)GetValue(CollapseButtonStringProperty); }
            set { SetValue(CollapseButtonStringProperty, value); }
        }
    }
}
