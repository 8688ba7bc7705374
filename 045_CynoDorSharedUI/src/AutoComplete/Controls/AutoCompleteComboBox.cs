using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using CynoDor.SharedUI.AutoComplete.Core;

namespace CynoDor.SharedUI.AutoComplete.Controls
{
    /// <summary>
    /// Editable combo box that shows the AutoCompleteManager's suggestions in a popup under the
    /// text; a click on a suggestion takes it as the text.
    /// </summary>
    public class AutoCompleteComboBox : ComboBox
    {
        private readonly Popup _popup;
        private readonly ListBox _suggestions;
        private TextBox _textBox;
        private bool _settingText;

        public AutoCompleteComboBox()
        {
            IsEditable = true;
            _suggestions = new ListBox { MaxHeight = 200 };
            _suggestions.PreviewMouseLeftButtonUp += SuggestionsMouseUp;
            _popup = new Popup { Child = _suggestions, StaysOpen = false, PlacementTarget = this, Placement = PlacementMode.Bottom };
            AutoCompleteManager = new AutoCompleteManager();
        }

        private AutoCompleteManager _manager;

        public AutoCompleteManager AutoCompleteManager
        {
            get => _manager;
            set
            {
                if (_manager != null) _manager.SuggestionsFound -= ShowSuggestions;
                _manager = value;
                if (_manager != null) _manager.SuggestionsFound += ShowSuggestions;
            }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            if (_textBox != null) _textBox.TextChanged -= EditTextChanged;
            _textBox = GetTemplateChild("PART_EditableTextBox") as TextBox;
            if (_textBox != null) _textBox.TextChanged += EditTextChanged;
        }

        private void EditTextChanged(object sender, TextChangedEventArgs e)
        {
            if (_settingText || !_textBox.IsKeyboardFocusWithin) return;
            AutoCompleteManager?.TextChanged(_textBox.Text);
        }

        private void ShowSuggestions(string pattern, IList<string> items)
        {
            if (_textBox == null || _textBox.Text != pattern) return;
            _suggestions.ItemsSource = items;
            _popup.MinWidth = ActualWidth;
            _popup.IsOpen = items.Count > 0;
            if (items.Count == 0) return;
            if (AutoCompleteManager.AutoSelectFirstSuggestion) _suggestions.SelectedIndex = 0;
            if (AutoCompleteManager.AutoAppend && items[0].StartsWith(pattern, System.StringComparison.CurrentCultureIgnoreCase))
            {
                SetText(pattern + items[0].Substring(pattern.Length));
                _textBox.Select(pattern.Length, items[0].Length - pattern.Length);
            }
        }

        private void SuggestionsMouseUp(object sender, MouseButtonEventArgs e)
        {
            if (!(_suggestions.SelectedItem is string item)) return;
            _popup.IsOpen = false;
            SetText(item);
            _textBox?.Select(item.Length, 0);
            OnAutoCompleteMouseSelected(this, new ItemSelectedEventArgs(item));
        }

        private void SetText(string text)
        {
            _settingText = true;
            Text = text;
            _settingText = false;
        }

        protected virtual void OnAutoCompleteMouseSelected(object sender, ItemSelectedEventArgs args)
        {
        }
    }
}
