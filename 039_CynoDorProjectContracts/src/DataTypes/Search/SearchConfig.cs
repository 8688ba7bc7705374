/*
 * Extends SearchData with a list of JoinClause links, and can be built from an existing
 * SearchData.
 */
using System.Collections.Generic;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    public class SearchConfig : SearchData
    {
        /// <summary>
        /// Starts as an empty list, so Links is not null on a new instance.
        /// </summary>
        List<JoinClause> _links = new List<JoinClause>();
        public List<JoinClause> Links
        {
            get => _links;
            set
            {
                // Only replacing the list raises a change; adding or removing entries in the
                // current list raises nothing.
                if (Equals(Links, value))
                    return;
                _links = value;
                RaisePropertyChanged(nameof(Links));
            }
        }
        public SearchConfig()
        {
        }
        
        /// <summary>
        /// Does not chain to the parameterless constructor, but the field initializer has already
        /// set Links to an empty list before CopyProperties runs.
        /// </summary>
        public SearchConfig(SearchData searchData)
        {
            searchData.CopyProperties(this);
        }
    }
}
