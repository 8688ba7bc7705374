/*
 * Holds the search dialog's layout: an orientation of type SearchLayoutType, an optional width and
 * height, and an optional flag for drawing a border around the search operator. The setters follow
 * the usual pattern of returning on an unchanged value and raising the change notification
 * otherwise. ToString gives a short summary that shows only the values that are set.
 */
using System.ComponentModel.DataAnnotations;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    public class Layout : NotifyChanged
    {
        /// <summary>
        /// Not nullable, so a new instance holds the default value of SearchLayoutType, the member
        /// with value 0.
        /// </summary>
        SearchLayoutType _layoutType;
        int? _width;
        int? _height;
        bool? _searchOperatorHasBorder;

        [Display(Name = "Ausrichtung", Order = 1)]
        public SearchLayoutType LayoutType
        {
            get => _layoutType;
            set
            {
                if (_layoutType == value)
                    return;
                _layoutType = value;
                RaisePropertyChanged(nameof(LayoutType));
            }
        }
        [Display(Name = "Dialogbreite", Order = 2)]
        public int? Width
        {
            get => _width;
            set
            {
                // Lifted nullable comparison: going from null to a number, or back to null, counts
                // as a change and is raised.
                if (Width == value)
                    return;
                _width = value;
                RaisePropertyChanged(nameof(Width));
            }
        }
        [Display(Name = "Dialoghöhe", Order = 3)]
        public int? Height
        {
            get => _height;
            set
            {
                if (Height == value)
                    return;
                _height = value;
                RaisePropertyChanged(nameof(Height));
            }
        }

        /// <summary>
        /// Suchoperator mit Rahmen markieren
        /// </summary>
        [Display(Name= "Suchoperator mit Rahmen", Order= 4)]
        public bool? SearchOperatorHasBorder
        {
            get => _searchOperatorHasBorder;
            set
            {
                if (SearchOperatorHasBorder == value)
                    return;
                _searchOperatorHasBorder = value;
                RaisePropertyChanged(nameof(SearchOperatorHasBorder));
            }
        }

        /// <summary>
        /// Width and Height are added only when set, and SearchOperatorHasBorder never appears.
        /// With Width 800 and Height 600 the result is "Ausrichtung: X, Breite: 800, Höhe: 600".
        /// </summary>
        public override string ToString()
        {
            // Without a width this gives e.g. "Ausrichtung: X, Höhe: 300".
            return $"Ausrichtung: {LayoutType}{(Width.HasValue ? $", Breite: {Width}" : "")}{(Height.HasValue ? $", Höhe: {Height}" : "")}";
        }
    }
}
