// Stand-in for the namespace Infragistics.Win.UltraWinEditors (Infragistics NetAdvantage for WinForms): text and combo
// editors built on WinForms' TextBox and ComboBox; only the members the CynoDor parts use.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraTextEditor : System.Windows.Forms.TextBox, ISupportInitialize
    {
        private Appearance _appearance = new Appearance();

        public UltraTextEditor() { _appearance.Changed += AppearanceChanged; }

        public Appearance Appearance
        {
            get => _appearance;
            set
            {
                _appearance.Changed -= AppearanceChanged;
                _appearance = value ?? new Appearance();
                _appearance.Changed += AppearanceChanged;
                AppearanceChanged(this, EventArgs.Empty);
            }
        }

        private void AppearanceChanged(object sender, EventArgs e)
        {
            switch (_appearance.TextHAlign)
            {
                case HAlign.Center: TextAlign = HorizontalAlignment.Center; break;
                case HAlign.Right: TextAlign = HorizontalAlignment.Right; break;
                default: TextAlign = HorizontalAlignment.Left; break;
            }
            if (!_appearance.ForeColor.IsEmpty) ForeColor = _appearance.ForeColor;
        }

        /// <summary>Raised when the user leaves the editor after editing in it.</summary>
        public event EventHandler AfterExitEditMode;

        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            AfterExitEditMode?.Invoke(this, EventArgs.Empty);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UltraComboEditor : System.Windows.Forms.ComboBox, ISupportInitialize
    {
        /// <summary>Completes typed text from the list.</summary>
        public bool AutoComplete
        {
            get => AutoCompleteMode != AutoCompleteMode.None;
            set
            {
                AutoCompleteMode = value ? AutoCompleteMode.SuggestAppend : AutoCompleteMode.None;
                AutoCompleteSource = value ? AutoCompleteSource.ListItems : AutoCompleteSource.None;
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
