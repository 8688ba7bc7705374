// Stand-in for MahApps.Metro's DataGridNumericUpDownColumn: a text column showing numbers in StringFormat (no up/down buttons).
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace MahApps.Metro.Controls
{
    public class DataGridNumericUpDownColumn : DataGridTextColumn
    {
        public bool HideUpDownButtons { get; set; }

        public string StringFormat { get; set; }

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            if (!string.IsNullOrEmpty(StringFormat) && Binding is Binding binding && binding.StringFormat == null)
                binding.StringFormat = StringFormat;
            return base.GenerateElement(cell, dataItem);
        }
    }
}
