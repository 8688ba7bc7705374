/*
 * A search-result column that adds a Visible flag to ColumnBase, and that flag starts as true.
 */
using System.ComponentModel;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    [DisplayName("Ergebnisspalte")]
    public class ResultColumn : ColumnBase
    {
        bool _visible;

        [DisplayName("Sichtbar")]
        public bool Visible
        {
            get => _visible;
            set
            {
                if (_visible == value)
                    return;
                _visible = value;
                RaisePropertyChanged(nameof(Visible));
            }
        }

        /// <summary>
        /// XmlSerializer calls this constructor and sets only the elements it finds, so a column
        /// read without a Visible element is shown.
        /// </summary>
        public ResultColumn()
        {
            Visible = true;
        }
    }
}
