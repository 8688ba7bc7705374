/*
 * Holds the optional search-dialog settings for autocomplete, for searching again after a
 * parameter is cleared, and for closing the search when a filecard opens or something is shown in
 * the map. Every field is nullable, so an unset option is kept apart from false or zero, and
 * ToString leaves unset options out. Each setter returns early when the value has not changed;
 * otherwise it stores the value and raises the change notification inherited from NotifyChanged,
 * so bound views only react to real changes. The Display attributes give each property a label, a
 * description and a position from 0 to 5.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    public class Advanced : NotifyChanged
    {
        /// <summary>
        /// Null stands for an option that was never set; see how ToString skips values without
        /// HasValue.
        /// </summary>
        bool? _autoComplete;
        int? _autoCompleteMinSearchTermLength;
        int? _autoCompleteDelay;
        int? _autoCompleteMaxResults;
        bool? _searchOnClear;
        bool? _closeOnFilecard;
        bool? _closeOnShowInMap;

        [Display(Name = "Autovervollständigen", Description = "Autovervollständigen aktivieren", Order = 0)]
        public bool? AutoComplete
        {
            get => _autoComplete;
            set
            {
                // Nullable equality is lifted: null == null is true, so setting null over null
                // raises nothing, while null and false count as different, so that change is
                // raised.
                if (AutoComplete == value)
                    return;
                _autoComplete = value;
                RaisePropertyChanged(nameof(AutoComplete));
            }
        }
        [Display(Name = "Autoverv. min. Länge", Description = "Autovervollständigen: Minimale Suchparameterlänge", Order = 1)]
        public int? AutoCompleteMinSearchTermLength
        {
            get => _autoCompleteMinSearchTermLength;
            set
            {
                if (AutoCompleteMinSearchTermLength == value)
                    return;
                _autoCompleteMinSearchTermLength = value;
                RaisePropertyChanged(nameof(AutoCompleteMinSearchTermLength));
            }
        }
        [Display(Name = "Autoverv. Verzögerung", Description = "Autovervollständigen: Vorschläge verzögert aktualisieren (ms)", Order = 2)]
        public int? AutoCompleteDelay
        {
            get => _autoCompleteDelay;
            set
            {
                if (AutoCompleteDelay == value)
                    return;
                _autoCompleteDelay = value;
                RaisePropertyChanged(nameof(AutoCompleteDelay));
            }
        }
        /// <summary>
        /// This property uses DisplayName and Description instead of Display, so it has no Order
        /// value among the 0 to 5 used by the others.
        /// </summary>
        [DisplayName("Autoverv. Ergebnisanzahl"), Description("Autovervollständigen: Maximale Anzahl Ergebnisse")]
        public int? AutoCompleteMaxResults
        {
            get => _autoCompleteMaxResults;
            set
            {
                if (AutoCompleteMaxResults == value)
                    return;
                _autoCompleteMaxResults = value;
                RaisePropertyChanged(nameof(AutoCompleteMaxResults));
            }
        }
        [Display(Name= "SearchOnClear", Description = "Automatisch neu Suchen nach Löschen eines Suchparameters", Order = 3)]
        public bool? SearchOnClear
        {
            get => _searchOnClear;
            set
            {
                if (SearchOnClear == value)
                    return;
                _searchOnClear = value;
                RaisePropertyChanged(nameof(SearchOnClear));
            }
        }
        /// <summary>
        /// Beim Aufruf der Karteikarte Suchfenster schließen
        /// </summary>
        [Display(Name= "CloseOnFilecard", Description = "Beim Öffnen der Karteikarte die Suche schließen", Order = 4)]
        public bool? CloseOnFilecard
        {
            get => _closeOnFilecard;
            set
            {
                if (CloseOnFilecard == value)
                    return;
                _closeOnFilecard = value;
                RaisePropertyChanged(nameof(CloseOnFilecard));
            }
        }
        [Display(Name= "CloseOnShowInMap", Description= "Beim Zeigen in der Karte die Suche schließen", Order= 5),]
        public bool? CloseOnShowInMap
        {
            get => _closeOnShowInMap;
            set
            {
                if (CloseOnShowInMap == value)
                    return;
                _closeOnShowInMap = value;
                RaisePropertyChanged(nameof(CloseOnShowInMap));
            }
        }

        /// <summary>
        /// Builds the summary only from AutoComplete, AutoCompleteDelay,
        /// AutoCompleteMinSearchTermLength and SearchOnClear, in that order; the other options
        /// never appear. Example: AutoComplete = true and AutoCompleteDelay = 300, with the rest
        /// null, gives "Autoverv.: True Verzög.: 300 " with a trailing space. If none of the four
        /// is set, the result is "".
        /// </summary>
        public override string ToString()
        {
            var result = "";
            if (AutoComplete.HasValue)
                result += $"Autoverv.: {AutoComplete} ";
            if (AutoCompleteDelay.HasValue)
                result += $"Verzög.: {AutoCompleteDelay} ";
            if (AutoCompleteMinSearchTermLength.HasValue)
                result += $"min. Länge: {AutoCompleteMinSearchTermLength} ";
            if (SearchOnClear.HasValue)
                result += $"Autosuche bei Löschen: {SearchOnClear} ";
            return result;
        }
    }
}
