/*
 * Base for named search items whose Label falls back to Name when no label of its own is set.
 * Change notification comes from NotifyChanged.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    public class ItemBase : NotifyChanged
    {
        string _name;
        string _label;

        [Display(Name = "Name", Order = 1)]
        public string Name
        {
            get => _name;
            set
            {
                if (string.Equals(_name, value, StringComparison.Ordinal))
                    return;
                _name = value;
                // Label is raised too, because Label returns Name whenever no label is set. For
                // example, with Name "STRASSE" and no label, Label is "STRASSE".
                RaisePropertyChanged(nameof(Label));
                RaisePropertyChanged(nameof(Name));
            }
        }
        [Display(Name = "Beschriftung", Order = 2)]
        public string Label
        {
            // The stored label wins only when IsEmpty reports it as not empty; otherwise the
            // current Name is returned.
            get => !_label.IsEmpty() ? _label : Name;
            set
            {
                if (string.Equals(_label, value,StringComparison.Ordinal))
                    return;
                _label = value;
                RaisePropertyChanged(nameof(Label));
            }
        }

        /// <summary>
        /// Returns Name as it is, so an item without a name gives back null.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }
    }
}
