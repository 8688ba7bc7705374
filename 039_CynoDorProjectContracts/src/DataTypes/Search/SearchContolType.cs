using System.ComponentModel;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    /// <summary>
    ///     Ein Enum, welches alle möglichen Feldtypen definiert.
    /// </summary>
    public enum SearchContolType
    {
        /// <summary>
        ///     Element vom Anwender wählbar
        /// </summary>
        ComboBox,

        /// <summary>
        ///     Eingebunden in Combobox bzw DatePickerComboBox
        /// </summary>
        [Browsable(false)]
        TextBox,

        /// <summary>
        ///     Anzeigemodus
        /// </summary>
        CheckBox,

        /// <summary>
        ///     Eingebunden in Combobox bzw DatePickerComboBox.
        /// </summary>
        [Browsable(false)]
        DatePicker,

        /// <summary>
        ///     Element vom Anwender wählbar. Flag um DatePicker in die Combobox einzubinden.
        /// </summary>
        DatePickerCombo
    }
}
