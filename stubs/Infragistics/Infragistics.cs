// Stand-in for the Infragistics Windows Forms controls (UltraLabel, UltraButton and the UltraWinEditors):
// each one is the matching Windows Forms control with the few members StatViewer sets or calls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public enum GradientStyle { Default, None, Vertical, Horizontal }
    public enum VAlign { Default, Top, Middle, Bottom }
    public enum DropDownStyle { Default, DropDown, DropDownList }
    public enum ButtonDisplayStyle { Always, Never, OnMouseEnter, OnFocus }

    // The look of a control; the control takes over BackColor/ForeColor, vertical text alignment and Image.
    public class Appearance
    {
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public VAlign TextVAlign { get; set; }
        public object Image { get; set; }

        /// <summary>
        /// Only BackColor, ForeColor, TextVAlign and a button's Image are carried over here;
        /// BackColor2 and BackGradientStyle are stored but never drawn, whereas Infragistics paints
        /// the gradient they describe.
        /// </summary>
        internal void ApplyTo(Control c)
        {
            if (!BackColor.IsEmpty) c.BackColor = BackColor;
            if (!ForeColor.IsEmpty) c.ForeColor = ForeColor;
            var label = c as Label;
            if (label != null && TextVAlign != VAlign.Default)
                label.TextAlign = TextVAlign == VAlign.Top ? ContentAlignment.TopLeft : TextVAlign == VAlign.Middle ? ContentAlignment.MiddleLeft : ContentAlignment.BottomLeft;
            var button = c as ButtonBase;
            if (button != null && Image is Image) { button.Image = (Image)Image; button.ImageAlign = ContentAlignment.MiddleLeft; }
        }
    }

    public class ValueListItem
    {
        public ValueListItem(object dataValue) { DataValue = dataValue; }
        public object DataValue { get; set; }
        public string DisplayText { get { return Convert.ToString(DataValue); } }
        public override string ToString() { return DisplayText; }
    }

    public class ValueListItemsCollection
    {
        private readonly ComboBox.ObjectCollection m_items;
        internal ValueListItemsCollection(ComboBox.ObjectCollection items) { m_items = items; }
        public int Count { get { return m_items.Count; } }
        public ValueListItem this[int index] { get { return (ValueListItem)m_items[index]; } }
        public ValueListItem Add(object dataValue) { var item = new ValueListItem(dataValue); m_items.Add(item); return item; }
        public void Clear() { m_items.Clear(); }
    }
}

namespace Infragistics.Win.Misc
{
    public class UltraLabel : Label
    {
        private Appearance m_appearance;
        /// <summary>
        /// The look is applied only when an Appearance is assigned, so later edits to its
        /// properties show only after it is assigned again; in Infragistics the control follows
        /// changes to its Appearance.
        /// </summary>
        public Appearance Appearance { get { return m_appearance; } set { m_appearance = value; if (value != null) value.ApplyTo(this); } }
    }

    public class UltraButton : Button
    {
        private Appearance m_appearance;
        public Appearance Appearance { get { return m_appearance; } set { m_appearance = value; if (value != null) value.ApplyTo(this); } }
    }
}

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraCheckEditor : CheckBox { }

    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }

    // SelectionChanged follows every change of the selected item, by the user or by code.
    public class UltraComboEditor : ComboBox, ISupportInitialize
    {
        private readonly ValueListItemsCollection m_items;
        public UltraComboEditor() { m_items = new ValueListItemsCollection(base.Items); }
        public event EventHandler SelectionChanged;
        public new ValueListItemsCollection Items { get { return m_items; } }
        public new DropDownStyle DropDownStyle
        {
            get { return base.DropDownStyle == ComboBoxStyle.DropDownList ? Infragistics.Win.DropDownStyle.DropDownList : Infragistics.Win.DropDownStyle.DropDown; }
            set { base.DropDownStyle = value == Infragistics.Win.DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (SelectionChanged != null) SelectionChanged(this, e);
        }
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }

    public class UltraNumericEditor : NumericUpDown, ISupportInitialize
    {
        // Bounds set while the control initialises clamp Value but raise no ValueChanged.
        private bool m_bInit;
        void ISupportInitialize.BeginInit() { m_bInit = true; }
        void ISupportInitialize.EndInit() { m_bInit = false; }
        protected override void OnValueChanged(EventArgs e) { if (!m_bInit) base.OnValueChanged(e); }
        public object MinValue { get { return Minimum; } set { Minimum = Convert.ToDecimal(value); } }
        public object MaxValue { get { return Maximum; } set { Maximum = Convert.ToDecimal(value); } }
        public string MaskInput { get; set; }
        public char PromptChar { get; set; }
        public ButtonDisplayStyle SpinButtonDisplayStyle { get; set; }
        // Text set by code becomes the Value when it is a number within the bounds, and shows.
        public override string Text
        {
            get { return base.Text; }
            set { decimal d; if (decimal.TryParse(value, out d) && d >= Minimum && d <= Maximum) Value = d; base.Text = value; }
        }
    }

    public class UltraDateTimeEditor : DateTimePicker, ISupportInitialize
    {
        /// <summary>
        /// A null value converts to DateTime.MinValue, which DateTimePicker rejects as below its
        /// MinDate, whereas the Infragistics editor accepts null as an empty value.
        /// </summary>
        public new object Value { get { return base.Value; } set { base.Value = Convert.ToDateTime(value); } }
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }
}
