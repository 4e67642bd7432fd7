/*
 * Text box bound to a double Value: changes to Value redraw Text through the property callback,
 * while typed text reaches Value only through TakeText, on Enter or when focus leaves.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace TORVONIXStyle
{
    /// <summary>
    /// Numeric input box: Value is bound two-way, and typed text is taken on Enter or when focus
    /// leaves.
    /// </summary>
    public class NumericUpDown : TextBox
    {
        /// <summary>
        /// Two-way by default, so a plain binding in markup also updates its source.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(double), typeof(NumericUpDown),
            new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((NumericUpDown)d).ShowValue()));

        public NumericUpDown()
        {
            ShowValue();
        }

        public double Value
        {
            get { return (double)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        private void ShowValue()
        {
            Text = Value.ToString(CultureInfo.CurrentCulture);
        }

        private void TakeText()
        {
            double value;
            // Text that does not parse in the current culture leaves Value unchanged, and
            // ShowValue then puts the old number back.
            if (double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, out value))
                SetCurrentValue(ValueProperty, value);
            ShowValue();
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
                TakeText();
            base.OnPreviewKeyDown(e);
        }

        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            TakeText();
            base.OnLostKeyboardFocus(e);
        }
    }
}
